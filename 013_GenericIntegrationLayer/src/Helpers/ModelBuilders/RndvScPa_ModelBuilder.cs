/*
 * Describes the RndvScPa entity to the OData model builder. It registers the "RndvScPa" entity set
 * and swaps raw properties for their string-form or main/computed twins under the original names.
 * It also hides navigation and bookkeeping properties, declares a five-part composite key, pulls
 * six related entity builders into the same model, and binds one function and five actions to the
 * entity type. The protected overrides fill hooks of ModelBuilderBase<RndvScPa> and share no state
 * beyond the builder or type configuration each is handed.
 */
using System;
using System.Collections.Generic;
using System.Web;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;
using RALSATO.Models;
using RALSATO.Common.Models;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScPa_ModelBuilder : ModelBuilderBase<RndvScPa>
    {
        /// <summary>
        /// The entity set name "RndvScPa" is the URL segment clients query, e.g. /RndvScPa.
        /// </summary>
        protected override EntitySetConfiguration<RndvScPa> RegisterEntitySet(
            ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScPa>("RndvScPa");
        }

        protected override void IgnoreProperties(
            EntityTypeConfiguration<RndvScPa> typeConfig)
        {
            // Each pair follows one pattern: Ignore drops the underlying property from the EDM,
            // then Property(...).Name gives its _STR twin the dropped name. Clients thus see the
            // original column name carrying the string form, e.g. VALID_SPECSA_STR appears as
            // VALID_SPECSA.
            typeConfig.Ignore(x => x.VALID_SPECSA);
            typeConfig.Property(x => x.VALID_SPECSA_STR).Name = "VALID_SPECSA";
            typeConfig.Ignore(x => x.VALID_SPECSB);
            typeConfig.Property(x => x.VALID_SPECSB_STR).Name = "VALID_SPECSB";
            typeConfig.Ignore(x => x.VALID_SPECSC);
            typeConfig.Property(x => x.VALID_SPECSC_STR).Name = "VALID_SPECSC";

            typeConfig.Ignore(x => x.VALID_LIMITSA);
            typeConfig.Property(x => x.VALID_LIMITSA_STR).Name = "VALID_LIMITSA";
            typeConfig.Ignore(x => x.VALID_LIMITSB);
            typeConfig.Property(x => x.VALID_LIMITSB_STR).Name = "VALID_LIMITSB";
            typeConfig.Ignore(x => x.VALID_LIMITSC);
            typeConfig.Property(x => x.VALID_LIMITSC_STR).Name = "VALID_LIMITSC";

            typeConfig.Ignore(x => x.VALID_TARGETA);
            typeConfig.Property(x => x.VALID_TARGETA_STR).Name = "VALID_TARGETA";
            typeConfig.Ignore(x => x.VALID_TARGETB);
            typeConfig.Property(x => x.VALID_TARGETB_STR).Name = "VALID_TARGETB";
            typeConfig.Ignore(x => x.VALID_TARGETC);
            typeConfig.Property(x => x.VALID_TARGETC_STR).Name = "VALID_TARGETC";

            typeConfig.Ignore(x => x.MANUALLY_ENTERED);
            typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = "MANUALLY_ENTERED";
            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";
            typeConfig.Ignore(x => x.CONFIRM_UID);
            typeConfig.Property(x => x.CONFIRM_UID_STR).Name = "CONFIRM_UID";
            typeConfig.Ignore(x => x.ALLOW_ANY_ME);
            typeConfig.Property(x => x.ALLOW_ANY_ME_STR).Name = "ALLOW_ANY_ME";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";
            typeConfig.Ignore(x => x.CALC_METHOD);
            typeConfig.Property(x => x.CALC_METHOD_STR).Name = "CALC_METHOD";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            // Text fields are split in two: the MAIN value takes the original name and the
            // COMPUTED value is exposed with a _TRANSLATED suffix, e.g. DESCRIPTION_COMPUTED
            // appears as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            typeConfig.Ignore(x => x.PA_SHORT_DESC);
            typeConfig.Property(x => x.PA_SHORT_DESC_MAIN).Name = "PA_SHORT_DESC";
            typeConfig.Property(x => x.PA_SHORT_DESC_COMPUTED).Name = "PA_SHORT_DESC_TRANSLATED";

            // Navigation and internal properties are left out of the EDM, so the entity is exposed
            // as flat columns. Several related types get their own entity sets in
            // BuildRelatedEntities instead.
            typeConfig.Ignore(x => x.RndvRScPa);
            typeConfig.Ignore(x => x.RndvScPaLang);
            typeConfig.Ignore(x => x.RndvChDpPa);
            typeConfig.Ignore(x => x.RndvScPaDc);
            typeConfig.Ignore(x => x.RndvScPaAc);

            typeConfig.Ignore(x => x.RndvPr);
            typeConfig.Ignore(x => x.RndvScPaSpc);
            typeConfig.Ignore(x => x.RndvScPaSpb);
            typeConfig.Ignore(x => x.RndvScPaSpa);
            typeConfig.Ignore(x => x.RndvScPg);
            typeConfig.Ignore(x => x.NodeNumber);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.AR);
        }

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScPa> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so these five calls form a
            // single composite key. Addressing one entity, as the bound operations below need,
            // takes all of SC, PG, PA, PGNODE and PANODE.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PANODE);
        }

        protected override void BuildRelatedEntities(
            ODataModelBuilder builder)
        {
            // Every related builder registers into the same ODataModelBuilder instance, so its
            // entity sets land in one EDM model alongside RndvScPa.
            new RndvScMe_ModelBuilder().BuildModel(builder);

            new RndvScPaAu_ModelBuilder().BuildModel(builder);

            new RndvScPaDc_ModelBuilder().BuildModel(builder);

            new RndvScPaSpa_ModelBuilder().BuildModel(builder);

            new RndvScPaSpb_ModelBuilder().BuildModel(builder);

            new RndvScPaSpc_ModelBuilder().BuildModel(builder);
        }

        protected override void
            RegisterBoundControllerFunctionsAndActions(
            EntityTypeConfiguration<RndvScPa> typeConfig)
        {
            // These operations are bound to the entity type, so each is invoked on one entity
            // addressed by its composite key. GetNextAvailableStatuses is an OData function,
            // called with GET and returning a list of NextStatus. The rest are actions called with
            // POST.
            var getNextAvailableStatusesFunction = typeConfig.Function("GetNextAvailableStatuses");
            getNextAvailableStatusesFunction.Returns<List<NextStatus>>();

            var updateParamAction = typeConfig.Action("Update");
            // The declared parameter names, such as "arguments" here, are the property names a
            // client must use in the action's JSON body.
            updateParamAction.Parameter<UpdateScPaArguments>("arguments");
            updateParamAction.Returns<string>();

            var changeStatusAction = typeConfig.Action("ChangeStatus");
            // ChangeStatus declares no return type, so it is modelled as an action with no result
            // payload.
            changeStatusAction.Parameter<NextStatus>("nextStatus");

            var addAttributeAction = typeConfig.Action("AddAttribute");
            addAttributeAction.Parameter<NewAttribute>("newAttribute");
            // AddAttribute is the only action here with a structured result. Update,
            // RemoveAttribute and UpdateAttribute return a plain string.
            addAttributeAction.Returns<NewAttributeResult>();

            var removeAttributeAction = typeConfig.Action("RemoveAttribute");
            removeAttributeAction.Parameter<AttributeToRemove>("attribute");
            removeAttributeAction.Returns<string>();

            var updateAttributeAction = typeConfig.Action("UpdateAttribute");
            updateAttributeAction.Parameter<AttributeValue>("attribute");
            updateAttributeAction.Returns<string>();
        }
    }
}
