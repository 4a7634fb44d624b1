/*
 * Describes RndvMtDc to an OData model through the ModelBuilderBase hooks. Unlike the other
 * builders here, it uses four key properties and drops only RndvMt and RndvDc.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMtDc_ModelBuilder : ModelBuilderBase<RndvMtDc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtDc> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.DC);
            // DC_VERSION is the fourth part of the key, so an entity is addressed by all four
            // values.
            typeConfig.HasKey(x => x.DC_VERSION);
        }

        protected override EntitySetConfiguration<RndvMtDc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtDc>(nameof(RndvMtDc));
        }
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtDc> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvDc);
        }
    }
}
