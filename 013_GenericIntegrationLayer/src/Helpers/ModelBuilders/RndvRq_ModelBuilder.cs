/*
 * Builds the OData model for RndvRq, keyed by RQ alone. It hides flag, text, history and
 * navigation properties and exposes string and main or translated variants under the original
 * names. It also pulls in the related request and formulation entity builders and declares custom
 * operations. Two unbound actions create requests from a request type. Operations bound to one
 * request read its next statuses, change status, edit attributes and formulation data, and assign
 * or unassign related records. Everything is written into the single ODataModelBuilder passed
 * through the base class hooks.
 */
using Microsoft.AspNet.OData.Builder;
using LorriVio.RALSATO.Common;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Collections.Generic;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRq_ModelBuilder : ModelBuilderBase<RndvRq>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRq> typeConfig)
        {
            // With a single-property key, a request is addressed by its RQ value alone.
            typeConfig.HasKey(x => x.RQ);
		}
		protected override EntitySetConfiguration<RndvRq> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvRq>("RndvRq");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration<RndvRq> typeConfig)
		{
			// For each flag, the raw property is ignored first so that its _STR counterpart can
			// take over the name without a clash.
			typeConfig.Ignore(x => x.ALLOW_ANY_IP);
			typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";
			typeConfig.Ignore(x => x.HAS_FORMULAWORKBENCH);
			typeConfig.Property(x => x.HAS_FORMULAWORKBENCH_STR).Name = "HAS_FORMULAWORKBENCH";
			typeConfig.Ignore(x => x.LOG_HS);
			typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
			typeConfig.Ignore(x => x.ALLOW_MODIFY);
			typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
			typeConfig.Ignore(x => x.ACTIVE);
			typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
			typeConfig.Ignore(x => x.AR);
			typeConfig.Property(x => x.AR_STR).Name = "AR";
			// Each text field becomes two properties: the _MAIN value under the original name and
			// the _COMPUTED value under a _TRANSLATED name.
			typeConfig.Ignore(x => x.DESCRIPTION);
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
			typeConfig.Ignore(x => x.RT_SHORT_DESC);
			typeConfig.Property(x => x.RT_SHORT_DESC_MAIN).Name = "RT_SHORT_DESC";
			typeConfig.Property(x => x.RT_SHORT_DESC_COMPUTED).Name = "RT_SHORT_DESC_TRANSLATED";
			// Navigation collections and history or event fields are dropped from the model, so
			// they are not part of the schema clients see or can select.
			typeConfig.Ignore(x => x.RndvContext);
			typeConfig.Ignore(x => x.RndvFmLyDetails);
			typeConfig.Ignore(x => x.RndvFmRolledupComp);
			typeConfig.Ignore(x => x.RndvRqAc);
			typeConfig.Ignore(x => x.RndvRqIi);
			typeConfig.Ignore(x => x.RndvRqIiPpsgRow);
			typeConfig.Ignore(x => x.RndvRqLang);
			typeConfig.Ignore(x => x.RndvUs);
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		}
		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			// All related builders write into this same builder, so their entity sets and types
			// end up in one model with RndvRq. Ignoring the RndvFmRolledupComp navigation above
			// does not stop that entity from getting its own set here.
			new RndvRqAu_ModelBuilder().BuildModel(builder);
			new RndvRqIc_ModelBuilder().BuildModel(builder);
			new RndvRqLo_ModelBuilder().BuildModel(builder);
			new RndvRqPl_ModelBuilder().BuildModel(builder);
			new RndvRqPp_ModelBuilder().BuildModel(builder);
			new RndvRqRq_ModelBuilder().BuildModel(builder);
			new RndvRqSc_ModelBuilder().BuildModel(builder);
			new RndvRqSp_ModelBuilder().BuildModel(builder);
			new RndvFmBomHeader_ModelBuilder().BuildModel(builder);
			new RndvFmComp_ModelBuilder().BuildModel(builder);
			new RndvFmCPs_ModelBuilder().BuildModel(builder);
			new RndvFmFavorite_ModelBuilder().BuildModel(builder);
			new RndvFmLy_ModelBuilder().BuildModel(builder);
			new RndvFmMat_ModelBuilder().BuildModel(builder);
			new RndvFmPs_ModelBuilder().BuildModel(builder);
			new RndvFmRolledupComp_ModelBuilder().BuildModel(builder);
			new RndvRt_ModelBuilder().BuildModel(builder);
			new RndvRtCl_ModelBuilder().BuildModel(builder);
		}
		protected override void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
		{
			// Unbound actions belong to the model rather than to an entity, so they are invoked by
			// name at the service root with an "argument" payload and return a RequestResponse.
			var createRequestByRequestTypeId = builder.Action("CreateRequestByRequestTypeId");
			createRequestByRequestTypeId.Parameter<RALSATO.Common.Models.CreateRequestByIdArgument>("argument");
			createRequestByRequestTypeId.Returns<RALSATO.Common.Models.RequestResponse>();


			// Same result type as the id-based action; only the argument type differs.
			var createRequestByRequestTypeShortDescription = builder.Action("CreateRequestByRequestTypeShortDescription");
			createRequestByRequestTypeShortDescription.Parameter<RALSATO.Common.Models.CreateRequestByShortDescArgument>("argument");
			createRequestByRequestTypeShortDescription.Returns<RALSATO.Common.Models.RequestResponse>();
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvRq> typeConfig)
        {
			// Bound operations attach to a single RndvRq, so each call targets one request through
			// its RQ key. GetNextAvailableStatuses is a function, so under OData it is called with
			// GET and has no side effects; the others are actions called with POST.
			var getNextAvailableStatuses = typeConfig.Function("GetNextAvailableStatuses");
			getNextAvailableStatuses.Returns<List<RALSATO.Models.NextStatus>>();

			var update = typeConfig.Action("Update");
			update.Parameter<RALSATO.Models.UpdateRqArguments>("arguments");
			update.Returns<string>();

			// ChangeStatus declares no return type, so it returns no payload; its parameter has
			// the same NextStatus type that GetNextAvailableStatuses returns in its list.
			var changeStatus = typeConfig.Action("ChangeStatus");
			changeStatus.Parameter<RALSATO.Models.NextStatus>("nextStatus");

			var addAttribute = typeConfig.Action("AddAttribute");
			addAttribute.Parameter<RALSATO.Common.Models.NewAttribute>("newAttribute");
			addAttribute.Returns<RALSATO.Common.Models.NewAttributeResult>();

			var removeAttribute = typeConfig.Action("RemoveAttribute");
			removeAttribute.Parameter<RALSATO.Common.Models.AttributeToRemove>("attribute");
            removeAttribute.Returns<string>();

			var updateAttribute = typeConfig.Action("UpdateAttribute");
			updateAttribute.Parameter<RALSATO.Common.Models.AttributeValue>("attribute");
			updateAttribute.Returns<string>();

			var initFormulation = typeConfig.Action("InitFormulation");
			initFormulation.Parameter<RALSATO.Common.Models.FWBInitializationArgument>( "arguments");
			initFormulation.Returns<string>();

			var updateFWBMaterials = typeConfig.Action("UpdateFWBMaterials");
			updateFWBMaterials.Parameter<RALSATO.Common.Models.UpdateFWBMaterialsArgument>("arguments");
			updateFWBMaterials.Returns<string>();


			// None of the assign or unassign actions declares a return type. The specification
			// pair takes EntityKeyVersionArgument, and the rest take EntityKeyArgument.
			var assignRequest = typeConfig.Action("AssignRequest");
			assignRequest.Parameter<RALSATO.Common.Models.EntityKeyArgument>("argument");

			var assignSample = typeConfig.Action("AssignSample");
			assignSample.Parameter<RALSATO.Common.Models.EntityKeyArgument>("argument");

			var assignSpecification = typeConfig.Action("AssignSpecification");
			assignSpecification.Parameter<RALSATO.Common.Models.EntityKeyVersionArgument>("argument");

			var assignPhantomSpecification = typeConfig.Action("AssignPhantomSpecification");
			assignPhantomSpecification.Parameter<RALSATO.Common.Models.EntityKeyArgument>("argument");

			var unassignRequest = typeConfig.Action("UnassignRequest");
			unassignRequest.Parameter<RALSATO.Common.Models.EntityKeyArgument>("argument");

			var unassignSample = typeConfig.Action("UnassignSample");
			unassignSample.Parameter<RALSATO.Common.Models.EntityKeyArgument>("argument");

			var unassignSpecification = typeConfig.Action("UnassignSpecification");
			unassignSpecification.Parameter<RALSATO.Common.Models.EntityKeyVersionArgument>("argument");

		}
    }
}
