/*
 * Builds the OData model entry for RndvSp on a shared ODataModelBuilder: it sets the composite key
 * and entity set, controls which properties are exposed and under which names, and declares the
 * custom actions and functions. Each method overrides a hook in ModelBuilderBase.
 * BuildRelatedEntities passes the same builder to the builders of related entities, so all their
 * types end up in one model.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;

    public class RndvSp_ModelBuilder : ModelBuilderBase<RndvSp>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSp> typeConfig)
        {
            // HasKey adds a key property each time it is called, so these two calls give a
            // composite key of SP and SP_VERSION, and an entity is addressed by both values.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
        }

        protected override EntitySetConfiguration<RndvSp> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name becomes the URL segment clients use to query this entity.
            return builder.EntitySet<RndvSp>("RndvSp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSp> typeConfig)
        {
            // Each flag follows the same pattern: the original property is ignored and its _STR
            // counterpart is published under the original name, so clients see the familiar name
            // but get the value of the _STR property. Without the Ignore, two properties would
            // carry the same name.
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            // ACTIVE
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            //AR
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";
            typeConfig.Ignore(x => x.HAS_ADHOC_APPROVAL);
            typeConfig.Property(x => x.HAS_ADHOC_APPROVAL_STR).Name = "HAS_ADHOC_APPROVAL";


            // DESCRIPTION is published from DESCRIPTION_MAIN, and DESCRIPTION_COMPUTED is
            // published separately as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // These members are left out of the published entity type, so they cannot be selected
            // or expanded through this entity set.
            typeConfig.Ignore(x => x.RndvBomImplosion);
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvEn);
            typeConfig.Ignore(x => x.RndvFr);
            typeConfig.Ignore(x => x.RndvSpAc);
            typeConfig.Ignore(x => x.RndvSpApproval);
            typeConfig.Ignore(x => x.RndvSpLang);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder registers its own entity into the same builder instance, so
            // those types join this model.
            new RndvSpAu_ModelBuilder().BuildModel(builder);
            new RndvSpContext_ModelBuilder().BuildModel(builder);
            new RndvSpIc_ModelBuilder().BuildModel(builder);
            new RndvSpSp_ModelBuilder().BuildModel(builder);
            new RndvSpApproval_ModelBuilder().BuildModel(builder);
            new RndvSpSsApproval_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
        {
            // specification management
            ActionConfiguration createSpecification = builder.Action("CreateSpecification");
            // The parameter name is the key the JSON request body must use.
            createSpecification.Parameter<RALSATO.Common.Models.CreateSpecificationArguments>("arguments");
            createSpecification.Returns<RALSATO.Common.Models.SpecificationResponse>();

            // bom explosion:
            ActionConfiguration bomExplosion = builder.Action("BomExplosion");
            bomExplosion.Parameter<RALSATO.Common.Models.BomExplosionArgument>("argument");
            bomExplosion.Returns<RALSATO.Common.Models.BomExplosionResultArgument>();
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvSp> typeConfig)
        {
            // Bound actions are called on one entity, addressed by its SP and SP_VERSION key.
            // CreateNewVersion takes no parameters beyond that entity.
            typeConfig.Action("CreateNewVersion")
                .Returns<RALSATO.Common.Models.SpecificationResponse>();

            ActionConfiguration copy = typeConfig.Action("Copy");
            copy.Parameter<RALSATO.Common.Models.CopySpecificationArguments>("arguments");
            copy.Returns<RALSATO.Common.Models.SpecificationResponse>();

            ActionConfiguration update = typeConfig.Action("Update");
            update.Parameter<RALSATO.Common.Models.UpdateSpArguments>("arguments");
            update.Returns<string>();

            // Declared as a function rather than an action, so in OData it is called with GET and
            // is meant to have no side effects. The actions in this method are called with POST.
            typeConfig.Function("GetNextAvailableStatuses").Returns<System.Collections.Generic.List<RALSATO.Models.NextStatus>>();
            // ChangeStatus declares no return type, so it returns no body.
            typeConfig.Action("ChangeStatus")
                .Parameter<RALSATO.Models.NextStatus>("nextStatus");


            // Specification Attributes
            ActionConfiguration removeAttribute = typeConfig.Action("RemoveAttribute");
            removeAttribute.Parameter<RALSATO.Common.Models.AttributeToRemove>("attribute");
            removeAttribute.Returns<string>();


            ActionConfiguration updateAttribute = typeConfig.Action("UpdateAttribute");
            updateAttribute.Parameter<RALSATO.Common.Models.AttributeValue>("attribute");
            updateAttribute.Returns<string>();

            ActionConfiguration addAttribute = typeConfig.Action("AddAttribute");
            addAttribute.Parameter<RALSATO.Common.Models.NewAttribute>("newAttribute");
            addAttribute.Returns<RALSATO.Common.Models.NewAttributeResult>();


            // ACCESS RIGHT
            ActionConfiguration addAccessRight = typeConfig.Action("AddAccessRight");
            addAccessRight.Parameter<RALSATO.Common.Models.AccessRightArguments>("newAccessRight");
            addAccessRight.Returns<string>();

            ActionConfiguration updateAccessRight = typeConfig.Action("UpdateAccessRight");
            updateAccessRight.Parameter<RALSATO.Common.Models.AccessRightArguments>("accessRight");
            updateAccessRight.Returns<string>();

            ActionConfiguration removeAccessRight = typeConfig.Action("RemoveAccessRight");
            // Removal takes the base argument type, while add and update take the full
            // AccessRightArguments.
            removeAccessRight.Parameter<RALSATO.Common.Models.AccessRightArgumentsBase>("accessRight");
            removeAccessRight.Returns<string>();
        }
    }
}
