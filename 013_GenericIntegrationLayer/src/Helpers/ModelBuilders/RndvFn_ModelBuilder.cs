/*
 * Registers RndvFn in an OData model, keyed on FN alone, with an entity set named after the class.
 * Its property setup swaps four flags for their string versions. It also splits each of two text
 * fields into a main value under the original name and a computed value under a _TRANSLATED name.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // Model builder class
    public class RndvFn_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvFn>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvFn> typeConfig)
        {
            typeConfig.HasKey(x => x.FN);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvFn> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvFn>(nameof(RnD.Model.EF.RndvFn));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvFn> typeConfig)
        {
            // Each raw flag is ignored before its _STR twin is renamed to the flag's name, so the
            // name stays unique and clients receive string values.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvFn.ACTIVE);
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvFn.ALLOW_MODIFY);
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = nameof(RndvFn.TRANSFERRED);
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvFn.LOG_HS);

            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = nameof(RndvFn.SHORT_DESC);
            // The computed text gets a literal name rather than nameof, so renaming the C#
            // property leaves the published SHORT_DESC_TRANSLATED unchanged. DESCRIPTION below
            // repeats the same pairing.
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvFn.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.RndvFnLang);
            typeConfig.Ignore(x => x.RndvCompFn);
        }

    }

}
