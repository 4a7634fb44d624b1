/*
 * Sets up how RndvScIc entities appear in the OData model: a three-part key, an entity set named
 * "RndvScIc", and string or main/computed variants published under the original column names. It
 * also adds operations bound to a single entity. BuildRelatedEntities registers the RndvScIi and
 * RndvScIcAu types into the same ODataModelBuilder, so one model holds all three.
 */
using RALSATO.Common.Models;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Security;
using System;
using System.Collections.Generic;
using RALSATO.Models;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScIc_ModelBuilder : ModelBuilderBase<RndvScIc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScIc> typeConfig)
        {
            // Each HasKey call adds one more key property, which gives a composite key of SC, IC
            // and ICNODE.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RndvScIc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScIc>("RndvScIc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScIc> typeConfig)
        {
            // Each pair follows one pattern. The typed property is ignored first, which frees its
            // name, and its _STR variant is then published under that name. For example, clients
            // read IS_PROTECTED_STR's value as "IS_PROTECTED".
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            // For text that can be translated, the _MAIN variant takes the original name and the
            // _COMPUTED variant is added as a separate *_TRANSLATED property. That means three
            // fields are handled this way, each giving two properties.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = "IC_SHORT_DESC";
            typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = "IC_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // Navigation collections and history or audit fields are left out, so only scalar
            // columns reach the entity type.
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvScIcAc);
            typeConfig.Ignore(x => x.RndvScIcLang);
            typeConfig.Ignore(x => x.NodeNumber);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x=>x.AR);
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvScIc> typeConfig)
        {
            // A function is bound to one RndvScIc instance and takes no parameters here. Its
            // result is a list of NextStatus, which a caller can feed back into ChangeStatus.
            var getNextAvailableStatuses = typeConfig.Function("GetNextAvailableStatuses");
            getNextAvailableStatuses.Returns<List<NextStatus>>();

            var update = typeConfig.Action("Update");
            // The string given here is the parameter name that callers must use in the action's
            // request body.
            update.Parameter<UpdateIcArguments>("arguments");
            update.Returns<string>();

            // Since no Returns is declared, ChangeStatus is an action with no result value.
            var changeStatus = typeConfig.Action("ChangeStatus");
            changeStatus.Parameter<NextStatus>("nextStatus");

            var addAttribute = typeConfig.Action("AddAttribute");
            addAttribute.Parameter<NewAttribute>("newAttribute");
            addAttribute.Returns<NewAttributeResult>();

            var updateAttribute = typeConfig.Action("UpdateAttribute");
            updateAttribute.Parameter<AttributeValue>("attribute");
            updateAttribute.Returns<string>();

            var removeAttribute = typeConfig.Action("RemoveAttribute");
            removeAttribute.Parameter<AttributeToRemove>("attribute");
            removeAttribute.Returns<string>();
        }

        /// <summary>
        /// Building the related types with the same builder instance adds their entity sets and
        /// keys to this one model, not to a separate one.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvScIi_ModelBuilder().BuildModel(builder);
            new RndvScIcAu_ModelBuilder().BuildModel(builder);
        }
    }
}
