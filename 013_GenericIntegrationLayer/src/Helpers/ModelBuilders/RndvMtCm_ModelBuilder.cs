/*
 * Describes RndvMtCm to an OData model: a composite key of MT, VERSION and CM, an entity set named
 * after the class, and a set of members kept out of it.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMtCm_ModelBuilder : ModelBuilderBase<RndvMtCm>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCm> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CM);
        }

        protected override EntitySetConfiguration<RndvMtCm> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCm>(nameof(RndvMtCm));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCm> typeConfig)
        {
            // Ignored members are absent from the model, so clients can neither read nor filter on
            // them.
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvCm);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
