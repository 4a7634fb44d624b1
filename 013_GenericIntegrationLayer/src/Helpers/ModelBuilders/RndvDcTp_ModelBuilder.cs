/*
 * Configures RndvDcTp for the OData model, keyed by DC_TP alone. DESCRIPTION is replaced by its
 * _MAIN and _COMPUTED variants, and three navigations are hidden. Building it also configures
 * RndvDcTpFlTp on the same model builder.
 */
using GenericIntegrationLayer.Helpers;
using RnD.Common.Enums;
using RnD.Model.EF;
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvDcTp_ModelBuilder : ModelBuilderBase<RndvDcTp>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvDcTp> typeConfig)
        {
            // A single HasKey gives a simple key, unlike the composite keys of the related types.
            typeConfig.HasKey(x => x.DC_TP);
        }

        protected override EntitySetConfiguration<RndvDcTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvDcTp>(nameof(RndvDcTp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvDcTp> typeConfig)
        {
            // DESCRIPTION_MAIN takes over the DESCRIPTION name once the original is ignored, and
            // DESCRIPTION_COMPUTED is published as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvDcTp.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.RndvDc);
            typeConfig.Ignore(x => x.RndvDcTpLang);
            typeConfig.Ignore(x => x.RndvObDcTp);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Using the same builder puts the RndvDcTpFlTp entity set in the model whenever
            // RndvDcTp is built.
            new RndvDcTpFlTp_ModelBuilder().BuildModel(builder);

        }

    }
}
