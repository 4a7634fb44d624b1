/*
 * Supplies the RndvScPg part of the OData model through ModelBuilderBase's hooks: the entity set
 * name, a three-part key, hidden and renamed properties, two child builders, and bound functions
 * and actions. Where the EF class has a raw property and a string or split counterpart, the raw
 * one is hidden and the counterpart is published under the raw name, so clients see "ACTIVE"
 * backed by ACTIVE_STR. Navigation and bookkeeping members such as RndvContext, Parameters, TR_SEQ
 * and EV_SEQ are left out of the model.
 */
#pragma warning disable
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Linq;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Security;
using System.Web.UI.HtmlControls;
using System.Xml.Serialization;
using Microsoft.OData.Edm;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Builder;
using Microsoft.AspNet.OData.Extensions;
using Microsoft.AspNet.OData.Formatter;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Query.Expressions;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	///<summary>
	///OData Default Model Builder for Entity model, called from OData route configurations
	///</summary>
	public class RndvScPg_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvScPg>
	{
		protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvScPg> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
			#region Entity Set

			// The string is the name clients put in URLs, e.g. ~/RndvScPg(...).
			return builder.EntitySet<RnD.Model.EF.RndvScPg>("RndvScPg");

			#endregion
		}

		/// <summary>
		/// Each HasKey call adds one property to the key, so the key is the composite of SC, PG and
		/// PGNODE, and a key segment must give all three.
		/// </summary>
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvScPg> typeConfig)
		{
			#region Keys

			//primary key
			typeConfig.HasKey(x => x.SC); 
			
			//primary key
			typeConfig.HasKey(x => x.PG); 
			
			//primary key
			typeConfig.HasKey(x => x.PGNODE); 
			
			#endregion
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvScPg> typeConfig)
		{
			#region Ignore Properties

			//Ignore/rename - MANUALLY_ENTERED
			typeConfig.Ignore(x => x.MANUALLY_ENTERED);
			// The raw property is ignored first, so its name is free for the string property that
			// replaces it; the same pattern repeats for each flag below.
			typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = "MANUALLY_ENTERED"; 
			
			//Ignore/rename - MANUALLY_ADDED
			typeConfig.Ignore(x => x.MANUALLY_ADDED);
			typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED"; 
			
			//Ignore/rename - CONFIRM_ASSIGN
			typeConfig.Ignore(x => x.CONFIRM_ASSIGN);
			typeConfig.Property(x => x.CONFIRM_ASSIGN_STR).Name = "CONFIRM_ASSIGN"; 
			
			//Ignore/rename - ALLOW_ANY_PR
			typeConfig.Ignore(x => x.ALLOW_ANY_PR);
			typeConfig.Property(x => x.ALLOW_ANY_PR_STR).Name = "ALLOW_ANY_PR"; 
			
			//Ignore/rename - NEVER_CREATE_METHODS
			typeConfig.Ignore(x => x.NEVER_CREATE_METHODS);
			typeConfig.Property(x => x.NEVER_CREATE_METHODS_STR).Name = "NEVER_CREATE_METHODS"; 
			
			//Ignore/rename - DELAY_UNIT
			typeConfig.Ignore(x => x.DELAY_UNIT);
			typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT"; 
			
			//Ignore/rename - LOG_HS
			typeConfig.Ignore(x => x.LOG_HS);
			typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS"; 
			
			//Ignore/rename - ALLOW_MODIFY
			typeConfig.Ignore(x => x.ALLOW_MODIFY);
			typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY"; 
			
			//Ignore/rename - ACTIVE
			typeConfig.Ignore(x => x.ACTIVE);
			typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE"; 
			
			//Ignore/rename - AR
			typeConfig.Ignore(x => x.AR);
			typeConfig.Property(x => x.AR_STR).Name = "AR"; 
			
			//Ignore/rename - DESCRIPTION
			typeConfig.Ignore(x => x.DESCRIPTION);
			// Text fields split in two: the _MAIN value takes the original name and the _COMPUTED
			// value is published as DESCRIPTION_TRANSLATED. VALUE_S and PG_SHORT_DESC follow the
			// same rule.
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
			
			//Ignore/rename - VALUE_S
			typeConfig.Ignore(x => x.VALUE_S);
			typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
			typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";
			
			//Ignore/rename - PG_SHORT_DESC
			typeConfig.Ignore(x => x.PG_SHORT_DESC);
			typeConfig.Property(x => x.PG_SHORT_DESC_MAIN).Name = "PG_SHORT_DESC";
			typeConfig.Property(x => x.PG_SHORT_DESC_COMPUTED).Name = "PG_SHORT_DESC_TRANSLATED";
			
			//Ignore/rename - RndvContext
			typeConfig.Ignore(x => x.RndvContext);
			
			//Ignore/rename - Parameters
			typeConfig.Ignore(x => x.Parameters);
			
			//Ignore/rename - RndvPp
			typeConfig.Ignore(x => x.RndvPp);
			
			//Ignore/rename - RndvRScPg
			typeConfig.Ignore(x => x.RndvRScPg);
			
			//Ignore/rename - RndvScPgAc
			typeConfig.Ignore(x => x.RndvScPgAc);
			
			//Ignore/rename - RndvScPgLang
			typeConfig.Ignore(x => x.RndvScPgLang);
			
			//Ignore/rename - NodeNumber
			typeConfig.Ignore(x => x.NodeNumber);
			
			//Ignore/rename - EnableHistory
			typeConfig.Ignore(x => x.EnableHistory);
			
			//Ignore/rename - TR_SEQ
			typeConfig.Ignore(x => x.TR_SEQ);
			
			//Ignore/rename - EV_SEQ
			typeConfig.Ignore(x => x.EV_SEQ);
			
			//Ignore/rename - WHAT
			typeConfig.Ignore(x => x.WHAT);
			
			//Ignore/rename - WHAT_DESCRIPTION
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
			
			//Ignore/rename - AR
			typeConfig.Ignore(x => x.AR);
			
			#endregion
		}

		/// <summary>
		/// The RndvScPa and RndvScPgAu builders register their own entity types into the same
		/// builder, so one call on this builder also adds those children to the model.
		/// </summary>
		protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
			#region Related Entities

			//Build child rndvscpa  - many
			new RndvScPa_ModelBuilder().BuildModel(builder);
			
			//Build child rndvscpgau  - many
			new RndvScPgAu_ModelBuilder().BuildModel(builder);
		
			#endregion
		}

		protected override void RegisterBoundControllerFunctionsAndActions(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvScPg> typeConfig)
		{
			#region Controller Functions
			
			//GetNextAvailableStatuses function
			var getNextAvailableStatuses = typeConfig.Function("GetNextAvailableStatuses");
			// Bound to a single entity, so it is called as
			// ~/RndvScPg(key)/GetNextAvailableStatuses, which CustomEntitySetRoutingConvention
			// routes after adding the key route values.
			getNextAvailableStatuses.Returns<System.Collections.Generic.List<RALSATO.Models.NextStatus>>();
			
			#endregion
			#region Controller Actions

			//Update action
			var update = typeConfig.Action("Update");
			// Actions are bound to one entity and take their parameters from the request body by
			// the names given here, e.g. a JSON object with an "arguments" property for Update;
			// CustomEntitySetRoutingConvention routes them by action name.
			update.Parameter<RALSATO.Common.Models.UpdateScPgArguments>("arguments");
			update.Returns<System.String>();
			
			//ChangeStatus action
			var changeStatus = typeConfig.Action("ChangeStatus");
			// No Returns call is made, so ChangeStatus declares no return type.
			changeStatus.Parameter<RALSATO.Models.NextStatus>("nextStatus");
			
			//AddAttribute action
			var addAttribute = typeConfig.Action("AddAttribute");
			addAttribute.Parameter<RALSATO.Common.Models.NewAttribute>("newAttribute");
			// AddAttribute is the only action here that returns a structured result; Update,
			// RemoveAttribute and UpdateAttribute return a string.
			addAttribute.Returns<RALSATO.Common.Models.NewAttributeResult>();
			
			//RemoveAttribute action
			var removeAttribute = typeConfig.Action("RemoveAttribute");
			removeAttribute.Parameter<RALSATO.Common.Models.AttributeToRemove>("attribute");
			removeAttribute.Returns<System.String>();
			
			//UpdateAttribute action
			var updateAttribute = typeConfig.Action("UpdateAttribute");
			updateAttribute.Parameter<RALSATO.Common.Models.AttributeValue>("attribute");
			updateAttribute.Returns<System.String>();
			
			#endregion
		}
	}
}
#pragma warning restore
