/*
 * Builds the OData model for RndvSc through overrides of ModelBuilderBase. It registers the entity
 * set keyed on SC and hides raw and navigation members, so clients see string and "main" variants
 * under the original names. It also declares actions and functions bound to a single RndvSc, adds
 * related entity models to the same builder, and declares two unbound sample-creation actions.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using System.Collections.Generic;
using RnD.Model.EF;
using RALSATO.Models;
using RALSATO.Common.Models;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSc_ModelBuilder : ModelBuilderBase<RndvSc>
    {
        protected override EntitySetConfiguration<RndvSc> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The set name "RndvSc" becomes the URL segment clients address, for example
            // RndvSc('key').
            return builder.EntitySet<RndvSc>("RndvSc");
        }

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSc> typeConfig)
        {
            // Key lookups and bound operations on a single entity resolve against SC.
            typeConfig.HasKey(x => x.SC);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSc> typeConfig)
        {

            // Each pair first drops the raw property and then gives its _STR counterpart the freed
            // name. For example, clients read and write ALLOW_ANY_PP as the string-typed value,
            // and the two properties never share one name in the model.
            typeConfig.Ignore(x => x.ALLOW_ANY_PP);
            typeConfig.Property(x => x.ALLOW_ANY_PP_STR).Name = "ALLOW_ANY_PP";
            typeConfig.Ignore(x => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.IS_INTERVENTION);
            typeConfig.Property(x => x.IS_INTERVENTION_STR).Name = "IS_INTERVENTION";
            // DESCRIPTION is served from DESCRIPTION_MAIN, while the computed value is a separate
            // DESCRIPTION_TRANSLATED property. ST_SHORT_DESC below follows the same scheme.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";            
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.ST_SHORT_DESC);
            typeConfig.Property(x => x.ST_SHORT_DESC_MAIN).Name = "ST_SHORT_DESC";
            typeConfig.Property(x => x.ST_SHORT_DESC_COMPUTED).Name = "ST_SHORT_DESC_TRANSLATED";

            // Navigation collections and internal members are kept out of the EDM type, so they
            // appear neither in payloads nor as $expand targets.
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvScAc);
            typeConfig.Ignore(x => x.RndvSdCellSc);
            typeConfig.Ignore(x => x.RndvSdSc);
            typeConfig.Ignore(x => x.RndvScLang);
            typeConfig.Ignore(x => x.RndvScIi);
            typeConfig.Ignore(x => x.ChildSamples);
            typeConfig.Ignore(x => x.ParentSamples);
            typeConfig.Ignore(x => x.RndvSt);
            typeConfig.Ignore(x => x.RndvUs);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);           
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvSc> typeConfig)
        {
            // Bound actions are posted to a single entity; the parameter name "arguments" is the
            // key the request body must use.
            var updateAction = typeConfig.Action("Update");
            updateAction.Parameter<UpdateScArguments>("arguments");
            updateAction.Returns<string>();

            var addAttributeAction = typeConfig.Action("AddAttribute");
            addAttributeAction.Parameter<NewAttribute>("newAttribute");
            addAttributeAction.Returns<NewAttributeResult>();

            var removeAttributeAction = typeConfig.Action("RemoveAttribute");
            removeAttributeAction.Parameter<AttributeToRemove>("attribute");
            removeAttributeAction.Returns<string>();

            var updateAttributeAction = typeConfig.Action("UpdateAttribute");
            updateAttributeAction.Parameter<AttributeValue>("attribute");
            updateAttributeAction.Returns<string>();

            // A bound function takes no parameters besides the entity itself and returns a
            // collection of NextStatus.
            var getNextAvailableStatuses = typeConfig.Function("GetNextAvailableStatuses");
            getNextAvailableStatuses.Returns<List<NextStatus>>();

            // ChangeStatus declares no return type, so a successful call carries no payload.
            var changeStatusAction = typeConfig.Action("ChangeStatus");
            changeStatusAction.Parameter<NextStatus>("nextStatus");
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Related entity models are built into the same builder instance, so the types they
            // reference end up in one shared model.
            new RndvScIc_ModelBuilder().BuildModel(builder);
            new RndvScAu_ModelBuilder().BuildModel(builder);
            new RndvScPg_ModelBuilder().BuildModel(builder);
            new RndvScSc_ModelBuilder().BuildModel(builder);
            new RndvScLo_ModelBuilder().BuildModel(builder);
            new RndvRqSc_ModelBuilder().BuildModel(builder);
            new RndvEqCt_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
        {
            // Unbound actions are called at the service root rather than on an existing RndvSc,
            // and both return a SampleResponse.
            var createSampleBySampleTypeId = builder.Action("CreateSampleBySampleTypeId");
            createSampleBySampleTypeId.Parameter<EntityKeyArgument>("argument");
            createSampleBySampleTypeId.Returns<SampleResponse>();

            var createSampleByShortDescription = builder.Action("CreateSampleByShortDescription");
            createSampleByShortDescription.Parameter<ShortDescriptionArgument>("argument");
            createSampleByShortDescription.Returns<SampleResponse>();
        }
    }
}
