/*
 * Configures the RndvBomUsage lookup entity for the OData model: BOM_USAGE alone is its key and
 * its set is named RndvBomUsage. The header builder also builds it.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvBomUsage_ModelBuilder : ModelBuilderBase<RndvBomUsage>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvBomUsage> typeConfig)
        {
            typeConfig.HasKey(x => x.BOM_USAGE);
        }

        protected override EntitySetConfiguration<RndvBomUsage> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvBomUsage>("RndvBomUsage");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvBomUsage> typeConfig)
        {
            // Without this navigation property, usages link to headers only through the BOM_USAGE
            // value that both carry.
            typeConfig.Ignore(x => x.RndvBomHeader);
        }
    }
}
