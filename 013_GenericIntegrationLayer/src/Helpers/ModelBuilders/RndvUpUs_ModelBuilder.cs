/*
 * Configures RndvUpUs for the OData model with a composite key of UP, US and VERSION, an entity
 * set named RndvUpUs, and hidden bookkeeping members. Nothing here renames a property.
 */
using System.Web;
using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Security;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvUpUs_ModelBuilder : ModelBuilderBase<RndvUpUs>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUpUs> typeConfig)
        {
            // Each HasKey call adds one part to a single key, so a row is found only by all three
            // values UP, US and VERSION together.
            typeConfig.HasKey(x => x.UP);
            typeConfig.HasKey(x => x.US);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvUpUs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvUpUs>("RndvUpUs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUpUs> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
