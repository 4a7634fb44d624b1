/*
 * Configures how RndvRqIc is exposed through OData: a composite key, the entity set RndvRqIc, raw
 * members hidden so that string or main/translated variants can take their names, and operations
 * bound to one entity. Each override fills one hook of ModelBuilderBase, and the RndvRqIi and
 * RndvRqIcAu builders write into the same ODataModelBuilder.
 */
using System;
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqIc_ModelBuilder : ModelBuilderBase<RndvRqIc>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvRqIc> typeConfig)
        {
            // Each HasKey call adds a property to the key rather than replacing it, so an entity
            // URL must supply RQ, IC and ICNODE together.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RndvRqIc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqIc>("RndvRqIc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqIc> typeConfig)
        {
            // Ignoring the raw member frees the name IS_PROTECTED for the string-valued twin;
            // without it, two properties would claim one EDM name. The flags below repeat this
            // pattern.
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

            // One raw member gives way to two: DESCRIPTION_MAIN is published as DESCRIPTION and
            // DESCRIPTION_COMPUTED as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = "IC_SHORT_DESC";
            typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = "IC_SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvRqIcAc);
            typeConfig.Ignore(x => x.RndvRqIcLang);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            typeConfig.Ignore(x => x.NodeNumber);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both builders receive this same builder, so their types end up in the model built
            // here.
            new RndvRqIi_ModelBuilder().BuildModel(builder);
            new RndvRqIcAu_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvRqIc> typeConfig)
        {
            // Operations registered on typeConfig are bound to a single RndvRqIc addressed by its
            // key; this one is a function returning a list of NextStatus.
            FunctionConfiguration getNextAvailableStatuses = typeConfig.Function("GetNextAvailableStatuses");
            getNextAvailableStatuses.Returns<System.Collections.Generic.List<RALSATO.Models.NextStatus>>();

            ActionConfiguration update = typeConfig.Action("Update");
            // The controller finds each value in ODataActionParameters under the parameter name
            // given here.
            update.Parameter<RALSATO.Models.UpdateIcArguments>("arguments");
            update.Returns<string>();

            // No return type is declared, so ChangeStatus is published as an action without a
            // result.
            ActionConfiguration changeStatus = typeConfig.Action("ChangeStatus");
            changeStatus.Parameter<RALSATO.Models.NextStatus>("nextStatus");

            ActionConfiguration addAttribute = typeConfig.Action("AddAttribute");
            addAttribute.Parameter<RALSATO.Common.Models.NewAttribute>("newAttribute");
            addAttribute.Returns<RALSATO.Common.Models.NewAttributeResult>();

            ActionConfiguration removeAttribute = typeConfig.Action("RemoveAttribute");
            removeAttribute.Parameter<RALSATO.Common.Models.AttributeToRemove>("attribute");
            removeAttribute.Returns<string>();

            ActionConfiguration updateAttribute = typeConfig.Action("UpdateAttribute");
            updateAttribute.Parameter<RALSATO.Common.Models.AttributeValue>("attribute");
            updateAttribute.Returns<string>();
        }
    }
}
