/*
 * Exposes RndvEqInt through OData under a composite key of EQ, VERSION and INTERVENTION. Several
 * typed columns are swapped for their string counterparts, which keep the original names. The
 * description fields are remapped so clients see the main text as DESCRIPTION and the computed
 * text as DESCRIPTION_TRANSLATED.
 */
using GenericIntegrationLayer.Controllers;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEqInt_ModelBuilder : ModelBuilderBase<RndvEqInt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqInt> typeConfig)
        {
            typeConfig.HasKey(r => r.EQ);
            typeConfig.HasKey(r => r.VERSION);
            typeConfig.HasKey(r => r.INTERVENTION);
        }

        protected override EntitySetConfiguration<RndvEqInt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEqInt>("RndvEqInt");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqInt> typeConfig)
        {
            // Each pair hides the typed property and renames its _STR companion to the freed name,
            // so FREQ_TP_STR is served as FREQ_TP. Without the Ignore, two properties would
            // compete for one name.
            typeConfig.Ignore(r => r.FREQ_TP);
            typeConfig.Property(r => r.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(r => r.INVERT_FREQ);
            typeConfig.Property(r => r.INVERT_FREQ_STR).Name = "INVERT_FREQ";
            typeConfig.Ignore(r => r.WARN_UPFRONT);
            typeConfig.Property(r => r.WARN_UPFRONT_STR).Name = "WARN_UPFRONT";
            typeConfig.Ignore(r => r.WARN_GRACE);
            typeConfig.Property(r => r.WARN_GRACE_STR).Name = "WARN_GRACE";
            // DESCRIPTION is hidden so that DESCRIPTION_MAIN can take its name.
            typeConfig.Ignore(r => r.DESCRIPTION);
            typeConfig.Property(r => r.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(r => r.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            // Navigation properties and history fields stay out of the model.
            typeConfig.Ignore(r => r.RndvEq);
            typeConfig.Ignore(r => r.RndvScMe);
            typeConfig.Ignore(r => r.RndvEqIntLang);
            typeConfig.Ignore(r => r.EnableHistory);
            typeConfig.Ignore(r => r.TR_SEQ);
            typeConfig.Ignore(r => r.EV_SEQ);
            typeConfig.Ignore(r => r.WHAT);
            typeConfig.Ignore(r => r.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            
        }
    }
}
