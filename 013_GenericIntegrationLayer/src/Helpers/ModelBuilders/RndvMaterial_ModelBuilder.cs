/*
 * Describes how the RndvMaterial entity appears in the OData model: its key, its entity set, which
 * properties are hidden or renamed, which related entity types it pulls in, and its custom
 * actions. Each override is a ModelBuilderBase hook that receives either the shared
 * ODataModelBuilder or this entity's type configuration. Everything registered here therefore ends
 * up in the same EDM model as the related builders it invokes.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMaterial Model Builder Class 
    /// </summary>
    public class RndvMaterial_ModelBuilder : ModelBuilderBase<RndvMaterial>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMaterial> typeConfig)
        {
            // MA alone identifies a material, so a single key value addresses one entity in the
            // RndvMaterial set.
            typeConfig.HasKey(x => x.MA);
        }

        protected override EntitySetConfiguration<RndvMaterial> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMaterial>("RndvMaterial");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMaterial> typeConfig)
        {
            // ACTIVE is dropped first so ACTIVE_STR can take over its name, and clients see a
            // property called ACTIVE whose values come from ACTIVE_STR. LOG_HS below uses the same
            // swap.
            typeConfig.Ignore(x => x.ACTIVE);
            var val = typeConfig.Property(x => x.ACTIVE_STR);
            val.Name = "ACTIVE";

            typeConfig.Ignore(x => x.LOG_HS);
            val = typeConfig.Property(x => x.LOG_HS_STR);
            val.Name = "LOG_HS";

            // DESCRIPTION is replaced by two properties: DESCRIPTION_MAIN is published under the
            // DESCRIPTION name, and DESCRIPTION_COMPUTED is published as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            val = typeConfig.Property(x => x.DESCRIPTION_MAIN);
            val.Name = "DESCRIPTION";
            val = typeConfig.Property(x => x.DESCRIPTION_COMPUTED);
            val.Name = "DESCRIPTION_TRANSLATED";

            // Internal system parameters
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Registers the related types on this same builder, so their entity sets and keys
            // exist in the model this one produces. Each call runs that builder's own hooks.
            new RndvMaterialAu_ModelBuilder().BuildModel(builder);
            new RndvMaterialAuLang_ModelBuilder().BuildModel(builder);
            new RndvMaterialLo_ModelBuilder().BuildModel(builder);
            new RndvSpContext_ModelBuilder().BuildModel(builder);
            new RndvMaterialLang_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterUnboundControllerFunctionsAndActions(ODataModelBuilder builder)
        {
            // Unbound actions are invoked by name on the service root rather than on one material.
            // Each takes a single body parameter named argument and returns the given response
            // model.
            var actionCreate = builder.Action("CreateMaterial");
            actionCreate.Parameter<RALSATO.Common.Models.MaterialArguments>("argument");
            actionCreate.Returns<RALSATO.Common.Models.MaterialResponse>();

            var actionImportFromERP = builder.Action("ImportMaterialFromERP");
            actionImportFromERP.Parameter<RALSATO.Common.Models.ImportMaterialArguments>("argument");
            actionImportFromERP.Returns<RALSATO.Common.Models.ExternalMaterialResponse>();


            var actionCreateExtenalProduct = builder.Action("CreateExternalMaterial");
            actionCreateExtenalProduct.Parameter<RALSATO.Common.Models.ExternalMaterialArguments>("argument");
            actionCreateExtenalProduct.Returns<RALSATO.Common.Models.ExternalMaterialResponse>();
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvMaterial> typeConfig)
        {
            // Bound actions apply to one RndvMaterial addressed by its MA key. UpdateMaterial
            // reuses MaterialArguments, but its parameter is named arguments, so request bodies
            // must use that member name.
            var actionUpdate = typeConfig.Action("UpdateMaterial");
            actionUpdate.Parameter<RALSATO.Common.Models.MaterialArguments>("arguments");
            actionUpdate.Returns<RALSATO.Common.Models.MaterialResponse>();

            var actionAddAttribute = typeConfig.Action("AddAttribute");
            actionAddAttribute.Parameter<RALSATO.Common.Models.NewAttribute>("newAttribute");
            actionAddAttribute.Returns<RALSATO.Common.Models.NewAttributeResult>();

            var actionRemoveAttribute = typeConfig.Action("RemoveAttribute");
            actionRemoveAttribute.Parameter<RALSATO.Common.Models.AttributeToRemove>("attribute");
            // RemoveAttribute, UpdateAttribute and the three plant actions declare a plain string
            // result rather than a response model.
            actionRemoveAttribute.Returns<string>();

            var actionUpdateAttribute = typeConfig.Action("UpdateAttribute");
            actionUpdateAttribute.Parameter<RALSATO.Common.Models.AttributeValue>("attribute");
            actionUpdateAttribute.Returns<string>();

            // AddPlant, UpdatePlant and RemovePlant take the same MaterialPlant parameter, so only
            // the action name selects the operation.
            var actionAddPlant = typeConfig.Action("AddPlant");
            actionAddPlant.Parameter<RALSATO.Common.Models.MaterialPlant>("materialPlant");
            actionAddPlant.Returns<string>();

            var actionUpdatePlant = typeConfig.Action("UpdatePlant");
            actionUpdatePlant.Parameter<RALSATO.Common.Models.MaterialPlant>("materialPlant");
            actionUpdatePlant.Returns<string>();

            var actionRemovePlant = typeConfig.Action("RemovePlant");
            actionRemovePlant.Parameter<RALSATO.Common.Models.MaterialPlant>("materialPlant");
            actionRemovePlant.Returns<string>();
        }

        #endregion
    }
}
