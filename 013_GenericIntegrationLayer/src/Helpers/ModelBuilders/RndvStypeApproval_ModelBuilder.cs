/*
 * Shapes the OData model for RndvStypeApproval through the ModelBuilderBase hooks: a key of STYPE,
 * SEQ and SS, an entity set named after the class, and five properties left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStypeApproval_ModelBuilder : ModelBuilderBase<RndvStypeApproval>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStypeApproval> typeConfig)
        {
            // The three HasKey calls build one composite key, so a row is identified only by all
            // three values.
            typeConfig.HasKey(x => x.STYPE);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.SS);
        }

        protected override EntitySetConfiguration<RndvStypeApproval> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStypeApproval>(nameof(RndvStypeApproval)); ;
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStypeApproval> typeConfig)
        {
            // There are only exclusions here; no _STR property is renamed.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
