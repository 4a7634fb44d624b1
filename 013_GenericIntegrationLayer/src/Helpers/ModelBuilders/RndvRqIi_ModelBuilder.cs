/*
 * Builds the OData description of RndvRqIi: a five-part key, an entity set, string and translated
 * replacements for many members, and bound actions. It also runs six further builders on the same
 * ODataModelBuilder, so configuring RndvRqIi pulls its related types into one model.
 */
using System;
using System.Linq.Expressions;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RALSATO.Common.Models;
using Model = RnD.Model;

namespace GenericIntegrationLayer.Helpers.ModelBuilders {
    public class RndvRqIi_ModelBuilder : ModelBuilderBase<Model.EF.RndvRqIi> {
        /// <summary>
        /// An item is addressed by RQ, IC, ICNODE, II and IINODE together; these are the first five
        /// parts of the RndvRqIiSpreadSheet key.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<Model.EF.RndvRqIi> typeConfig) {
                        typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);

        }

        protected override EntitySetConfiguration<Model.EF.RndvRqIi> RegisterEntitySet(ODataModelBuilder builder) {
            return builder.EntitySet<Model.EF.RndvRqIi>("RndvRqIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<Model.EF.RndvRqIi> typeConfig) {
            // Each pair ignores the raw member and gives its _STR counterpart the freed name, so
            // clients read and query IS_PROTECTED in its string form.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            // Text members split three ways: the original is hidden, _MAIN takes its name, and
            // _COMPUTED gets a _TRANSLATED suffix, so DSP_TITLE_COMPUTED becomes
            // DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.IIVALUE);
            typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
            typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";
            // The RndvRqIiAc and RndvRqIiLang references and the members below are dropped without
            // replacement.
            typeConfig.Ignore(x => x.RndvRqIiAc);
            typeConfig.Ignore(x => x.RndvRqIiLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION); 
            typeConfig.Ignore(x => x.WHY); 
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE); 
            
        }
        /// <summary>
        /// Each builder registers its type on the shared builder. RndvRqIiSpreadSheet_ModelBuilder
        /// in turn adds the cell type, so this one call covers at least seven further types.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder) {
            new RndvRqIiFormula_ModelBuilder().BuildModel(builder);
            new RndvRqIiLy_ModelBuilder().BuildModel(builder);
            new RndvRqIiPpsgAu_ModelBuilder().BuildModel(builder);
            new RndvRqIiPpsgCell_ModelBuilder().BuildModel(builder);
            new RndvRqIiPpsgRow_ModelBuilder().BuildModel(builder);
            new RndvRqIiSpreadSheet_ModelBuilder().BuildModel(builder);

        }

        /// <summary>
        /// These actions are bound to one RndvRqIi entity, which is addressed by its composite key.
        /// Parameter names must match those a controller reads from the posted parameters.
        /// </summary>
        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<Model.EF.RndvRqIi> typeConfig)
        {
                // Update takes one parameter named arguments of type UpdateIiArguments and returns
                // a string.
                var updateAction = typeConfig
                .Action("Update");
                updateAction
                .Parameter<UpdateIiArguments>("arguments");
                updateAction
                .Returns<string>();
                // UploadExistingDocuments takes a parameter named argument, singular, and declares
                // no return type.
                typeConfig
                .Action("UploadExistingDocuments")
                .Parameter<ExistingDocumentsArguments>("argument");
                // UploadNewDocuments takes no parameter and returns ExistingDocumentsArguments.
                typeConfig
                .Action("UploadNewDocuments")
                .Returns<ExistingDocumentsArguments>();
		}
    }
}
