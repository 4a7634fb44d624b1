/*
 * Registers RndvCyStyle with OData, keyed by two decimals and two strings, and hides its
 * navigation and history-related members.
 */
using System.Web.Http;
using RnD.Model.EF;
using RnD.BusinessLayer.Interfaces;
using System.Linq.Expressions;
using RnD.Security;
using System.Security.Permissions;
using Microsoft.AspNet.OData.Query;
using System.Net.Http.Formatting;
using Microsoft.AspNet.OData.Routing;
using Microsoft.AspNet.OData.Builder;
using Microsoft.AspNet.OData.Extensions;
using Microsoft.AspNet.OData;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCyStyle_ModelBuilder : ModelBuilderBase<RndvCyStyle>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCyStyle> typeConfig)
        {
            // CY, VERSION, VISUAL_CF and PROP_NAME form a composite key; the string parts are
            // quoted in URLs, for example (CY=1,VERSION=2,VISUAL_CF='x',PROP_NAME='y').
            typeConfig.HasKey<decimal>(x => x.CY);
            typeConfig.HasKey<decimal>(x => x.VERSION);
            typeConfig.HasKey<string>(x => x.VISUAL_CF);
            typeConfig.HasKey<string>(x => x.PROP_NAME);
        }

        protected override EntitySetConfiguration<RndvCyStyle> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name is the path segment clients use for this type.
            return builder.EntitySet<RndvCyStyle>("RndvCyStyle");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCyStyle> typeConfig)
        {
            //navigate properties
            typeConfig.Ignore(x => x.RndvCy);
            typeConfig.Ignore(x => x.RndvStyleDef);
            // The same history-related members hidden in RndvCyAu are hidden here too, so
            // EnableHistory and the sequence and WHAT members do not appear in this set's
            // payloads.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
