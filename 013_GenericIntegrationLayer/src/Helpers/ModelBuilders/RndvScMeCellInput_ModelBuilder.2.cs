using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Publishes cell inputs, one row per cell on a method node.
    /// </summary>
    public class RndvScMeCellInput_ModelBuilder : ModelBuilderBase<RndvScMeCellInput>
    {
        /// <summary>
        /// Eight properties form the composite key; each HasKey call adds one more part.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellInput> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.CELL);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeCellInput> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellInput>(nameof(RndvScMeCellInput));
        }

        /// <summary>
        /// The coded INPUT_TP is hidden and its text form takes over the name, so clients see text
        /// under the usual field name.
        /// </summary>
        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvScMeCellInput> typeConfig)
        {
            typeConfig.Ignore(x => x.INPUT_TP);
            typeConfig.Property(x=>x.INPUT_TP_STR).Name = nameof(RndvScMeCellInput.INPUT_TP);

            // The parent cell navigation is not published.
            typeConfig.Ignore(x => x.RndvScMeCell);
        }
    }
}
