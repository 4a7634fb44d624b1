/*
 * Describes the code entity for the OData model and starts a chain of builders. Its related-entity
 * step adds the spreadsheet builder, which in turn adds the cell builder, all into one
 * ODataModelBuilder. Typed flag members and multilingual text members are replaced by string or
 * split variants that are published under the original names. Navigations and event fields are
 * hidden. The builder also declares three bound actions.
 */
using Microsoft.AspNet.OData.Builder;

using RALSATO.Common.Models;

using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Enfoque ModelBuilding para Base de Códigos (Relaciones SISTEMA -> CÓDIGO)
    /// </summary>
    public class RndvScIi_ModelBuilder : ModelBuilderBase<RndvScIi>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScIi> typeConfig)
        {
            // The key is a composite of five decimals. The spreadsheet builder repeats these same
            // five as the leading part of its own key.
            typeConfig.HasKey<decimal>(x => x.SC);
            typeConfig.HasKey<decimal>(x => x.IC);
            typeConfig.HasKey<decimal>(x => x.ICNODE);
            typeConfig.HasKey<decimal>(x => x.IINODE);
            typeConfig.HasKey<decimal>(x => x.II);
        }

        protected override EntitySetConfiguration<RndvScIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScIi>("RndvScIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScIi> typeConfig)
        {
            // The same pattern repeats below. The typed member is ignored and its _STR counterpart
            // is renamed to the original name, so clients still see IS_PROTECTED, MANDATORY and
            // the rest. Without the Ignore, two EDM properties would share one name.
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

            typeConfig.Ignore(x => x.IIVALUE);
            // Each translatable text becomes two properties. The _MAIN value takes the plain name
            // and the _COMPUTED value is published with a _TRANSLATED suffix, for example IIVALUE
            // and IIVALUE_TRANSLATED.
            typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
            typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";

            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";

            // Navegaciones:
            typeConfig.Ignore(x => x.RndvSc);
            typeConfig.Ignore(x => x.RndvScIc);
            typeConfig.Ignore(x => x.RndvScIiAc);
            typeConfig.Ignore(x => x.RndvScIiLang);
            typeConfig.Ignore(x => x.EnableHistory);
            // External use fields manage:
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
            typeConfig.Ignore(x => x.AR);
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvScIiSpreadSheet_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvScIi> typeConfig)
        {
            // Bound actions are invoked on a single RndvScIi entity. The parameter names given
            // here are the keys the controller must read from the incoming action parameters.
            var updateAction = typeConfig.Action("Update");
            updateAction.Parameter<UpdateIiArguments>("arguments");
            updateAction.Returns<string >();

            var uploadExistingDocuments = typeConfig.Action("UploadExistingDocuments");
            // This parameter is named argument, in the singular, unlike Update's arguments. The
            // controller must read it by exactly this name.
            uploadExistingDocuments.Parameter<ExistingDocumentsArguments>("argument");

            var uploadNewDocuments = typeConfig.Action("UploadNewDocuments");
            // This action takes no parameter and returns the same argument type that the previous
            // action accepts.
            uploadNewDocuments.Returns<ExistingDocumentsArguments >();
        }
    }
}
