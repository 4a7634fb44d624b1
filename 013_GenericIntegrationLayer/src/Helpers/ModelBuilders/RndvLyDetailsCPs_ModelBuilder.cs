/*
 * Registers RndvLyDetailsCPs in the OData model by filling in the ModelBuilderBase hooks with a
 * five-part composite key and an entity set. The RndvLyDetails and RndvLyBomHeaderDetails builders
 * both call it.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLyDetailsCPs_ModelBuilder : ModelBuilderBase<RndvLyDetailsCPs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLyDetailsCPs> typeConfig)
        {
            // Add keys
            typeConfig.HasKey(x => x.LY);
            // Each HasKey call adds to one composite key; the layout version is named LY_VERSION
            // here, not VERSION as in the parent builders.
            typeConfig.HasKey(x => x.LY_VERSION);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.CPR);
            typeConfig.HasKey(x => x.CPR_SEQ);
        }

        protected override EntitySetConfiguration<RndvLyDetailsCPs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLyDetailsCPs>("RndvLyDetailsCPs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLyDetailsCPs> typeConfig)
        {
        }

        /// <summary>
        /// Left empty, so the chain of related builders ends at this entity.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
        }
    }
}
