/*
 * Registers the RndvPlSc entity as the set "RndvPlSc" keyed on PL alone, exposes FIXED_POSITION in
 * string form and hides several members. It then registers RndvPlScMeCell on the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlSc_ModelBuilder : ModelBuilderBase<RndvPlSc>
    {
        #region Implementation of ModelBuilderBase

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlSc> typeConfig)
        {
            // PL is the whole key here, while the cell set uses PL as only one of its eleven key
            // parts.
            typeConfig.HasKey(x => x.PL);
        }

        protected override EntitySetConfiguration<RndvPlSc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlSc>("RndvPlSc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlSc> typeConfig)
        {
            typeConfig.Ignore(x => x.FIXED_POSITION);
            // FIXED_POSITION_STR takes over the name of the ignored FIXED_POSITION, so the model
            // shows a single FIXED_POSITION property holding the string form.
            typeConfig.Property(x => x.FIXED_POSITION_STR).Name = "FIXED_POSITION";
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvPlScMeCell_ModelBuilder().BuildModel(builder);
        }

        #endregion
    }
}
