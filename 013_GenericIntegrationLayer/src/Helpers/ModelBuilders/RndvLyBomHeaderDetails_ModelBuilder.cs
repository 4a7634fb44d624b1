using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Configures the OData entity type and set for layout BOM header detail rows, exposing
    /// readable text forms in place of raw enum values.
    /// </summary>
    public class RndvLyBomHeaderDetails_ModelBuilder : ModelBuilderBase<RndvLyBomHeaderDetails>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLyBomHeaderDetails> typeConfig)
        {
            // Add keys
            typeConfig.HasKey(x => x.LY);
            // HasKey adds to the key rather than replacing it, so LY, VERSION and SEQ together
            // form a composite key and OData key lookups must supply all three.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvLyBomHeaderDetails> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLyBomHeaderDetails>("RndvLyBomHeaderDetails");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLyBomHeaderDetails> typeConfig)
        {
            // Ignore Computed Properties
            typeConfig.Ignore(x => x.DISP_TITLE);
            // DISP_TITLE is ignored first so its name is free for DISP_TITLE_MAIN to take; clients
            // see the main title under the original name.
            typeConfig.Property(x => x.DISP_TITLE_MAIN).Name = "DISP_TITLE";
            // The computed title is published under a separate name so it does not clash with
            // DISP_TITLE.
            typeConfig.Property(x => x.DISP_TITLE_COMPUTED).Name = "DISP_TITLE_TRANSLATED";

            // Ignore Navigation Properties
            typeConfig.Ignore(x => x.RndvLy);
            // Navigation properties are ignored so the set exposes flat rows only.
            typeConfig.Ignore(x => x.RndvLyBomHeaderDetailsLang);

            // Ignore non necessary properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            // Property Handling for DiplayType
            typeConfig.Ignore(x => x.DSP_TP);
            // The raw enum is ignored and the string form takes its name, so clients get readable
            // text under the same field name.
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP"; // Use the name from the DTO for the serialization.

            // Ignore - Or convert - enums
            typeConfig.Ignore(x => x.COL_ALIGNMENT_HEADER);
            // Each enum below follows the same pattern: ignore the raw value, then give the _STR
            // property the original name; skipping the Ignore would leave two properties with one
            // name.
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
            // Registers the property link set on the same builder so it belongs to the same model
            // as this set.
            new RndvLyDetailsCPs_ModelBuilder().BuildModel(builder);
        }
    }
}
