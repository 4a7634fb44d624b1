/*
 * Describes how RndvSpIi appears in the OData model: its composite key, its entity set, which
 * properties are hidden or renamed, the related entity types and the bound actions. Each part sits
 * in an override of a ModelBuilderBase<RndvSpIi> hook, working on the shared ODataModelBuilder or
 * on this type's configuration. Raw flag and text properties are hidden, and their _STR or _MAIN
 * variants take over the original names.
 */
using System;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RnD.BusinessLayer.Interfaces;

using System.Xml.Serialization;
using RnD.Common;
using RnD.Common.Enums;
using RALSATO.Common.Models;
using System.Web.Http.Results;
using Microsoft.OData.Edm;
using RnD;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIi_ModelBuilder : ModelBuilderBase<RndvSpIi>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIi> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so an entity is identified by
            // all six values together, SP through IINODE; dropping a call changes how clients
            // address a single entity.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvSpIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIi>("RndvSpIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIi> typeConfig)
        {
            // Each raw flag is ignored before its _STR twin takes the flag's name, as with
            // IS_PROTECTED_STR being exposed as IS_PROTECTED; the Ignore must come first, or two
            // properties would share one name.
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
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            // Text fields follow a three-way pattern: the raw property is hidden, _MAIN takes its
            // name and _COMPUTED gets a _TRANSLATED suffix, so II_SHORT_DESC_COMPUTED is exposed
            // as II_SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.IIVALUE);
            typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
            typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            // These members and the six below are dropped with no replacement, so clients cannot
            // select them through this model.
            typeConfig.Ignore(x => x.RndvSpIiAc);
            typeConfig.Ignore(x => x.RndvSpIiLang);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE);           
            typeConfig.Ignore(x => x.WHY);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Every related builder is given this same ODataModelBuilder, so its types and sets go
            // into the one model being built here.
            new RndvSpIiComp_ModelBuilder().BuildModel(builder);
            new RndvSpIiFormula_ModelBuilder().BuildModel(builder);
            new RndvSpIiLy_ModelBuilder().BuildModel(builder);
            new RndvSpIiPpsgAu_ModelBuilder().BuildModel(builder);
            new RndvSpIiPpsgCell_ModelBuilder().BuildModel(builder);
            new RndvSpIiPpsgRow_ModelBuilder().BuildModel(builder);
            new RndvSpIiSpreadSheet_ModelBuilder().BuildModel(builder);
            new RndvBomHeader_ModelBuilder().BuildModel(builder);
          
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvSpIi> typeConfig)
        {
            // Each action is bound to a single RndvSpIi entity and invoked on one keyed entity;
            // the Parameter string is the name clients use in the request body, here the singular
            // "argument".
            ActionConfiguration uploadExistingDocumentsAction = typeConfig.Action("UploadExistingDocuments");
            uploadExistingDocumentsAction.Parameter<ExistingDocumentsArguments>("argument");

            // Declares no parameter but returns ExistingDocumentsArguments, the reverse of
            // UploadExistingDocuments, which takes one and declares no return type.
            ActionConfiguration uploadNewDocumentsAction = typeConfig.Action("UploadNewDocuments");
            uploadNewDocumentsAction.Returns<ExistingDocumentsArguments>();

            ActionConfiguration updateAction = typeConfig.Action("Update");
            updateAction.Parameter<UpdateIiArguments>("arguments");
            updateAction.Returns<string>();

            ActionConfiguration createBomAction = typeConfig.Action("CreateBom");
            createBomAction.Parameter<BomArguments>("arguments");
            // CreateBom returns its result as a string.
            createBomAction.Returns<string>();


            // ClearBom takes nothing beyond the bound entity itself.
            ActionConfiguration clearBomAction = typeConfig.Action("ClearBom");            
            clearBomAction.Returns<string>();

            ActionConfiguration updateBomAction = typeConfig.Action("UpdateBom");
            updateBomAction.Parameter<UpdateBomArguments>("arguments");
            updateBomAction.Returns<string>();

            // The remaining actions share Update's shape: one parameter named "arguments" and a
            // string result.
            ActionConfiguration updateComponents = typeConfig.Action("UpdateComponents");
            updateComponents.Parameter<UpdateCompListArguments>("arguments");
            updateComponents.Returns<string>();

            ActionConfiguration updatePPSG = typeConfig.Action("UpdatePPSG");
            updatePPSG.Parameter<UpdateParameterSpecSetArguments>("arguments");
            updatePPSG.Returns<string>();
        }

    }
}
