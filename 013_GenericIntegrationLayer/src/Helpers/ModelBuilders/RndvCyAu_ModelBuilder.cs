/*
 * Exposes RndvCyAu through OData under a four-part composite key, with its VALUE column replaced
 * by the main and computed values and its relation and history-related members hidden.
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
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCyAu_ModelBuilder : ModelBuilderBase<RndvCyAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCyAu> typeConfig)
        {
            // Each HasKey call adds one more key property, so CY, VERSION, AU and AUSEQ together
            // form the key and a single entity is addressed by all four values.
            typeConfig.HasKey<decimal>(x => x.CY);
            typeConfig.HasKey<decimal>(x => x.VERSION);
            typeConfig.HasKey<decimal>(x => x.AU);
            typeConfig.HasKey<decimal>(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvCyAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCyAu>("RndvCyAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCyAu> typeConfig)
        {
            // VALUE is removed first so VALUE_MAIN can take its name without two properties
            // clashing; VALUE_COMPUTED appears as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);

            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            //navigate properties
            typeConfig.Ignore(x => x.RndvCy);
            typeConfig.Ignore(x => x.RndvCyAuLang);
            // Besides the navigation properties, EnableHistory and the TR_SEQ, EV_SEQ, WHAT and
            // WHAT_DESCRIPTION members are kept out of the model, so they do not appear in this
            // set's payloads.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
