using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Configures the OData entity type and set for layout detail rows, mirroring the BOM header
    /// builder's key and renaming rules.
    /// </summary>
    public class RndvLyDetails_ModelBuilder : ModelBuilderBase<RndvLyDetails>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLyDetails> typeConfig)
        {
            // Add keys
            typeConfig.HasKey(x => x.LY);
            // VERSION and SEQ are added to LY to form a composite key rather than replacing it.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvLyDetails> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLyDetails>("RndvLyDetails");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLyDetails> typeConfig)
        {
            // Ignore Computed Properties
            typeConfig.Ignore(x => x.DISP_TITLE);
            // The original DISP_TITLE is ignored so this main title can take its name without a
            // clash.
            typeConfig.Property(x => x.DISP_TITLE_MAIN).Name = "DISP_TITLE";
            typeConfig.Property(x => x.DISP_TITLE_COMPUTED).Name = "DISP_TITLE_TRANSLATED";

            // Ignore Navigation Properties
            typeConfig.Ignore(x => x.RndvLy);
            // Navigation properties are ignored so the set exposes flat rows only.
            typeConfig.Ignore(x => x.RndvLyDetailsLang);

            // Ignore non necessary properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            // Property Handling for DiplayType
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP"; // Use the name from the DTO for the serialization.

            // Ignore - Or convert - enums
            typeConfig.Ignore(x => x.COL_ALIGNMENT_HEADER);
            // Each raw enum is ignored before its _STR form takes the original name, so the field
            // keeps its name but carries readable text.
            typeConfig.Property(x => x.COL_ALIGNMENT_HEADER_STR).Name = "COL_ALIGNMENT_HEADER"; // Use the name from the DTO for the serialization.

            typeConfig.Ignore(x => x.COL_ALIGNMENT);
            typeConfig.Property(x => x.COL_ALIGNMENT_STR).Name = "COL_ALIGNMENT"; // Use the name from the DTO for the serialization.

            typeConfig.Ignore(x => x.COL_HIDDEN);
            typeConfig.Property(x => x.COL_HIDDEN_STR).Name = "COL_HIDDEN"; // Use the name from the DTO for the serialization.

            typeConfig.Ignore(x => x.COL_PROTECTED);
            typeConfig.Property(x => x.COL_PROTECTED_STR).Name = "COL_PROTECTED"; // Use the name from the DTO for the serialization.

            typeConfig.Ignore(x => x.COL_FROZEN);
            typeConfig.Property(x => x.COL_FROZEN_STR).Name = "COL_FROZEN"; // Use the name from the DTO for the serialization.

            typeConfig.Ignore(x => x.COL_RESIZABLE);
            typeConfig.Property(x => x.COL_RESIZABLE_STR).Name = "COL_RESIZABLE"; // Use the name from the DTO for the serialization.

            typeConfig.Ignore(x => x.COL_FILTER);
            typeConfig.Property(x => x.COL_FILTER_STR).Name = "COL_FILTER"; // Use the name from the DTO for the serialization.
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Registers the property link set on the same builder; it is also registered from the
            // BOM header builder.
            new RndvLyDetailsCPs_ModelBuilder().BuildModel(builder);
        }
    }
}
