/*
 * Configures how the RndvContext entity appears in an OData model: a decimal key, an entity set,
 * renamed and hidden properties, and one more builder for a related type. The methods override
 * ModelBuilderBase hooks and hold no state; each works only on the builder or type configuration
 * it is handed.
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
    public class RndvContext_ModelBuilder : ModelBuilderBase<RndvContext>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvContext> typeConfig)
        {
            // CONTEXT alone identifies a row, so it is the only key property.
            typeConfig.HasKey<decimal>(x => x.CONTEXT);
        }

        protected override EntitySetConfiguration<RndvContext> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string is the entity set name that OData routes and URLs use, so changing it
            // changes the path clients call.
            return builder.EntitySet<RndvContext>("RndvContext");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvContext> typeConfig)
        {
            // ACTIVE is dropped before ACTIVE_STR takes its name, so the model never holds two
            // properties called ACTIVE; AR follows the same pattern.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            typeConfig.Ignore(x => x.DESCRIPTION);

            // With DESCRIPTION ignored, clients see DESCRIPTION_MAIN under that name and
            // DESCRIPTION_COMPUTED as DESCRIPTION_TRANSLATED.
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            //navigate properties
            typeConfig.Ignore(x => x.RndvContextAc);
            // These relations are left out of the model, so none can be expanded or navigated
            // through this set.
            typeConfig.Ignore(x => x.RndvCy);
            typeConfig.Ignore(x => x.RndvFr);
            typeConfig.Ignore(x => x.RndvFrIp);
            typeConfig.Ignore(x => x.RndvPc);
            typeConfig.Ignore(x => x.RndvPp);
            typeConfig.Ignore(x => x.RndvPpPr);
            typeConfig.Ignore(x => x.RndvPrCy);
            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.RndvSc);
            typeConfig.Ignore(x => x.RndvScPg);
            typeConfig.Ignore(x => x.RndvSpContext);
            typeConfig.Ignore(x => x.RndvStPp);
            typeConfig.Ignore(x => x.RndvContextLang);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            (new RndvContextDetails_ModelBuilder()).BuildModel(builder);
        }
    }
}
