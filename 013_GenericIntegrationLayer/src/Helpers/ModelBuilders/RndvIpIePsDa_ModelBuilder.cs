/*
 * Describes RndvIpIePsDa for an OData model, with an eight-part composite key and an entity set of
 * the same name. RndvIpIePs_ModelBuilder builds it as a related entity on the same
 * ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIePsDa_ModelBuilder : ModelBuilderBase<RndvIpIePsDa>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIePsDa> typeConfig)
        {
            // Eight HasKey calls, each adding one property, give the composite key, so a client
            // must supply all eight values to address a single entity.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.IE_SEQ);
            typeConfig.HasKey(x => x.PR_SEQ);
            typeConfig.HasKey(x => x.LY);
            typeConfig.HasKey(x => x.LY_VERSION);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
        }

        protected override EntitySetConfiguration<RndvIpIePsDa> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIePsDa>("RndvIpIePsDa");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIePsDa> typeConfig)
        {
            // Unlike the Au builders, nothing is renamed here; the five listed members are only
            // removed from the EDM type.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }
}
