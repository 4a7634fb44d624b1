/*
 * Exposes RndvScMeCell through the OData model with an eight-part key, an entity set named
 * RndvScMeCell, four related entity builders and three bound actions. Several raw properties are
 * hidden, and their string, main or computed variants are published under the original names. Each
 * override fills one hook of ModelBuilderBase, which decides when they run. The overrides share no
 * state beyond the builder or type configuration they are passed.
 */
using Microsoft.AspNet.OData.Builder;
using Ninject;
using LorriVio.RALSATO.Common;
using RALSATO.Common.Models;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMeCell_ModelBuilder : ModelBuilderBase<RndvScMeCell>
    {
        /// <summary>
        /// Each HasKey call adds one more property to the key rather than replacing it, so the key
        /// is the combination SC through CELL. Removing a line changes the key clients use to
        /// address a cell.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCell> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.CELL);
        }

        protected override EntitySetConfiguration<RndvScMeCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCell>("RndvScMeCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMeCell> typeConfig)
        {
            // The raw property is ignored and its string variant takes its name, so clients see
            // CELL_TP in string form; the same pattern repeats for the next four flags.
            typeConfig.Ignore(x => x.CELL_TP);
            typeConfig.Property(x => x.CELL_TP_STR).Name = "CELL_TP";

            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";

            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";


            // Here one raw property is replaced by two: the main value takes the original name and
            // the computed value gets a _TRANSLATED suffix, so both DSP_TITLE and
            // DSP_TITLE_TRANSLATED appear.
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";


            // With these navigation properties ignored, the cell type exposes no links to them;
            // some of these types, such as input, output and spreadsheet, are added as separate
            // entities in BuildRelatedEntities.
            typeConfig.Ignore(x => x.RndvRScMeCell);
            typeConfig.Ignore(x => x.RndvScMe);
            typeConfig.Ignore(x => x.RndvScMeCellOutput);
            typeConfig.Ignore(x => x.RndvScMeCellInput);
            typeConfig.Ignore(x => x.RndvScMeCellLang);
            typeConfig.Ignore(x => x.SpreadSheet);

            typeConfig.Ignore(x => x.LocalizablePropertyNameMapping);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder adds its own entity to the same builder instance passed in
            // here.
            new RndvScMeCellInput_ModelBuilder().BuildModel(builder);
            new RndvScMeCellList_ModelBuilder().BuildModel(builder);
            new RndvScMeCellOutput_ModelBuilder().BuildModel(builder);
            new RndvScMeCellSpreadSheet_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterBoundControllerFunctionsAndActions(EntityTypeConfiguration<RndvScMeCell> typeConfig)
        {
            // Clients must use the exact action and parameter names registered here; Update takes
            // its payload under "arguments" and returns a string.
            ActionConfiguration update = typeConfig.Action("Update");
            update.Parameter<UpdateScMeCellArguments>("arguments");
            update.Returns<string>();

            // UploadExistingDocuments declares no return type, and its parameter is named
            // "argument", in the singular.
            ActionConfiguration uploadExistingDocuments = typeConfig.Action("UploadExistingDocuments");
            uploadExistingDocuments.Parameter<ExistingDocumentsArguments>("argument");
            
            // UploadNewDocuments takes no parameters and returns an ExistingDocumentsArguments
            // value.
            ActionConfiguration uploadNewDocuments = typeConfig.Action("UploadNewDocuments");
            uploadNewDocuments.Returns<ExistingDocumentsArguments>();
        }
    }
}
