/*
 * Registers RndvSpIiPpsgCell as an OData entity set with a seven-part composite key. It then
 * reshapes the properties: two are replaced by MAIN/COMPUTED pairs published under the original
 * and _TRANSLATED names, and several members are kept out of the model entirely.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiPpsgCell_ModelBuilder : ModelBuilderBase<RndvSpIiPpsgCell>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiPpsgCell> typeConfig)
        {
            // Seven key parts: PR_SEQ and LY_SEQ sit alongside the SP, IC and node values, so each
            // entity is addressed by all seven.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.PR_SEQ);
            typeConfig.HasKey(x => x.LY_SEQ);
        }

        protected override EntitySetConfiguration<RndvSpIiPpsgCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiPpsgCell>("RndvSpIiPpsgCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiPpsgCell> typeConfig)
        {
            // Ignore comes first so that the MAIN property can take the freed name LY_DSP_TITLE
            // without clashing.
            typeConfig.Ignore(x => x.LY_DSP_TITLE);
            typeConfig.Property(x => x.LY_DSP_TITLE_MAIN).Name = "LY_DSP_TITLE";
            typeConfig.Property(x => x.LY_DSP_TITLE_COMPUTED).Name = "LY_DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            // VALUE__S (double underscore) is excluded with no replacement, separate from the
            // VALUE_S swap above.
            typeConfig.Ignore(x => x.VALUE__S);

            typeConfig.Ignore(x => x.InternalFormat);

            typeConfig.Ignore(x => x.RndvSpIiPpsgRow);

            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);

            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);

            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            typeConfig.Ignore(x => x.RndvSpIiPpsgCellLang);
        }
    }
}
