/*
 * Describes RndvMtMr to an OData model through the ModelBuilderBase hooks: a composite key, an
 * entity set named after the class, and members left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMtMr_ModelBuilder : ModelBuilderBase<RndvMtMr>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtMr> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            // The third key part is CP, matching the RndvCp member that is ignored below.
            typeConfig.HasKey(x => x.CP);
        }

        protected override EntitySetConfiguration<RndvMtMr> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The set name comes from nameof, so it follows the class name.
            return builder.EntitySet<RndvMtMr>(nameof(RndvMtMr));
        }
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtMr> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvCp);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
