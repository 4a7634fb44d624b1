/*
 * Configures the RndvSpIiCompAu entity for the OData model with a three-part key and an entity set
 * named after the type. It splits VALUE into main and translated properties and removes navigation
 * and history members.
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
    public class RndvSpIiCompAu_ModelBuilder : ModelBuilderBase<RndvSpIiCompAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiCompAu> typeConfig)
        {
            // UNIQUE_ID, AU and AUSEQ together form the key, because each HasKey call appends one
            // more property.
            typeConfig.HasKey(x => x.UNIQUE_ID);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvSpIiCompAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiCompAu>(typeof(RndvSpIiCompAu).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiCompAu> typeConfig)
        {
			// VALUE itself is removed so that VALUE_MAIN can be published under that name, while
			// VALUE_COMPUTED appears as VALUE_TRANSLATED. If VALUE stayed, two properties would
			// share one name.
			typeConfig.Ignore(x => x.VALUE);			
			typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
			typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";						
			// The language collection, the parent link and the history fields are hidden, so none
			// of them appear in responses or metadata.
			typeConfig.Ignore(x => x.RndvSpIiCompAuLang);			
			typeConfig.Ignore(x => x.ParentEntity);			
			typeConfig.Ignore(x => x.EnableHistory);			
			typeConfig.Ignore(x => x.TR_SEQ);			
			typeConfig.Ignore(x => x.EV_SEQ);			
			typeConfig.Ignore(x => x.WHAT);			
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);			
        }
    }
}
