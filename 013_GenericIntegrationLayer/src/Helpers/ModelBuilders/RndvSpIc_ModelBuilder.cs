/*
 * Describes how the RndvSpIc entity appears in the OData model. It sets a four-part key, an entity
 * set named after the type, property renames, hidden members, and the bound function and actions
 * clients may call. Enum properties are replaced by their string counterparts under the original
 * names. Text fields are split into a main value and a translated value. Building it also
 * registers two related builders into the same ODataModelBuilder.
 */
using System.Collections.Generic;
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
using System;
using RnD.Common.History;
using System.Data.Entity;
using System.Web;
using System.Web.SessionState;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIc_ModelBuilder : ModelBuilderBase<RndvSpIc>
    {
        /// <summary>
        /// Each HasKey call adds another property to the key, so the key is the composite of SP,
        /// SP_VERSION, IC and ICNODE. A single entity can be addressed only with all four values.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIc> typeConfig)
        {
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RndvSpIc> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The set name is the CLR type name, so renaming the class changes the URL segment
            // clients use.
            return builder.EntitySet<RndvSpIc>(typeof(RndvSpIc).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIc> typeConfig)
        {
            // Each enum property is ignored first so that its _STR string counterpart can take
            // over the freed name. If the enum stayed in, two properties would share one name in
            // the model.
            typeConfig.Ignore(x=>x.IS_PROTECTED);//enum
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name="IS_PROTECTED";
            typeConfig.Ignore(x=>x.HIDDEN);//enum
            typeConfig.Property(x => x.HIDDEN_STR).Name="HIDDEN";
            typeConfig.Ignore(x=>x.LOG_HS);//enum
            typeConfig.Property(x => x.LOG_HS_STR).Name="LOG_HS";
            typeConfig.Ignore(x=>x.ALLOW_MODIFY);//enum
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name="ALLOW_MODIFY";
            typeConfig.Ignore(x=>x.ACTIVE);//enum
            typeConfig.Property(x => x.ACTIVE_STR).Name="ACTIVE";
            typeConfig.Ignore(x=>x.AR);//enum
            typeConfig.Property(x => x.AR_STR).Name="AR";
            typeConfig.Ignore(x=>x.FREQ_TP);//enum
            typeConfig.Property(x => x.FREQ_TP_STR).Name="FREQ_TP";
			// Text fields follow a second pattern. The original is dropped, the _MAIN value is
			// published under the original name, and the _COMPUTED value gets a _TRANSLATED
			// suffix, e.g. DESCRIPTION and DESCRIPTION_TRANSLATED.
			typeConfig.Ignore(x=>x.IC_SHORT_DESC);
			typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = "IC_SHORT_DESC";
			typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = "IC_SHORT_DESC_TRANSLATED";
			typeConfig.Ignore(x=>x.DESCRIPTION);
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
			typeConfig.Ignore(x=>x.LAST_COMMENT);
			typeConfig.Property(x => x.LAST_COMMENT_MAIN).Name = "LAST_COMMENT";
			typeConfig.Property(x => x.LAST_COMMENT_COMPUTED).Name = "LAST_COMMENT_TRANSLATED";
			typeConfig.Ignore(x=>x.DSP_TITLE);
			typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
			typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";			
            
			// Navigation collections and history bookkeeping fields are kept out of the model, so
			// OData clients can neither read nor expand them.
			typeConfig.Ignore(x => x.RndvIp);			
			typeConfig.Ignore(x => x.RndvSpIcAc);			
			typeConfig.Ignore(x => x.RndvSpIcAus);			
			typeConfig.Ignore(x => x.RndvSpIcLang);			
			typeConfig.Ignore(x => x.EnableHistory);			
			typeConfig.Ignore(x => x.TR_SEQ);			
			typeConfig.Ignore(x => x.EV_SEQ);			
			typeConfig.Ignore(x => x.WHAT);			
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);			
        }

        /// <summary>
        /// These operations are bound to the RndvSpIc entity type. Under OData rules the function
        /// is invoked with GET and must not change data. Actions are invoked with POST and take
        /// their parameters from the request body.
        /// </summary>
        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvSpIc> typeConfig)
        {
            typeConfig
                .Function("GetNextAvailableStatuses")
                .Returns<List<NextStatus>>();				 
            var updateAction = typeConfig
                .Action("Update")
                .Returns<string>();
            updateAction.Parameter<UpdateSpIcArguments>("arguments");

            // There is no Returns call, so ChangeStatus is declared without a return value.
            var changestatusAction = typeConfig
                .Action("ChangeStatus");
            changestatusAction.Parameter<NextStatus>("nextStatus");

            var removeattributeAction = typeConfig
                .Action("RemoveAttribute")
                .Returns<string>();
            removeattributeAction.Parameter<AttributeToRemove>("attribute");

            var updateattributeAction = typeConfig
                .Action("UpdateAttribute")
                .Returns<string>();
            updateattributeAction.Parameter<AttributeValue>("attribute");
            var addattributeAction = typeConfig
                .Action("AddAttribute")
                .Returns<NewAttributeResult>();
            addattributeAction.Parameter<NewAttribute>("newAttribute");

        }
		
		/// <summary>
		/// Adds the RndvSpIcAu and RndvSpIi types to the same builder, so they belong to the one
		/// model built here.
		/// </summary>
		protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvSpIcAu_ModelBuilder().BuildModel(builder);
            new RndvSpIi_ModelBuilder().BuildModel(builder);
        }
    }
}
