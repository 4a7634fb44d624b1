/*
 * Configures the RndvSpIiCompAl entity for the OData model with a key made of UNIQUE_ID and AL and
 * an entity set named after the type. It also removes navigation and history members, and adds no
 * renamed properties or bound operations.
 */
using System.Web.Http;
using RALSATO.Common.Attributes;
using RALSATO.Common.Models;
using RALSATO.Controllers;
using RALSATO.Models;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Builder;
using Microsoft.AspNet.OData.Routing;
using Microsoft.OData.Edm;
using Ninject;
using RnD.BusinessLayer.Interfaces;
using RnD.Common;
using RnD.Common.Enums;
using RnD.Model.EF;
using RnD.Security;
using RnD.Common.History;
using System.Data.Entity;
using System.Web;
using System.Web.SessionState;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiCompAl_ModelBuilder : ModelBuilderBase<RndvSpIiCompAl>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiCompAl> typeConfig)
        {
            // The two HasKey calls build a composite key, so addressing one entity needs both
            // UNIQUE_ID and AL.
            typeConfig.HasKey(x => x.UNIQUE_ID);
            typeConfig.HasKey(x => x.AL);
        }

        protected override EntitySetConfiguration<RndvSpIiCompAl> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiCompAl>(typeof(RndvSpIiCompAl).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiCompAl> typeConfig)
        {
			// Dropping RndvAl and ParentEntity keeps links to other entities out of the published
			// model. The history fields are hidden the same way.
			typeConfig.Ignore(x => x.RndvAl);			
			typeConfig.Ignore(x => x.ParentEntity);			
			typeConfig.Ignore(x => x.EnableHistory);			
			typeConfig.Ignore(x => x.TR_SEQ);			
			typeConfig.Ignore(x => x.EV_SEQ);			
			typeConfig.Ignore(x => x.WHAT);			
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);			
        }
    }
}
