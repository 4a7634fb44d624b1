/*
 * Publishes RndvEv as the OData entity set RndvEv, keyed by the pair TR_SEQ and EV_SEQ; unlike
 * most builders here it overrides no IgnoreProperties hook.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEv_ModelBuilder : ModelBuilderBase<RndvEv>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEv> typeConfig)
        {
            typeConfig.HasKey(x => x.TR_SEQ)
            .HasKey(x => x.EV_SEQ);
        }

        protected override EntitySetConfiguration<RndvEv> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEv>("RndvEv");
        }
    }
}
