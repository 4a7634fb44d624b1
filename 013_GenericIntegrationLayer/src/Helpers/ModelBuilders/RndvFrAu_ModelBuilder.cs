/*
 * Registers RndvFrAu in an OData model with a five-part key of FR, FR_VERSION, CONTEXT, AU and
 * AUSEQ, and an entity set named after the class. VALUE is split into a main output and a
 * translated output.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // Model builder class
    public class RndvFrAu_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvFrAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvFrAu> typeConfig)
        {
            typeConfig.HasKey(x => x.FR);
            typeConfig.HasKey(x => x.FR_VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvFrAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvFrAu>(nameof(RnD.Model.EF.RndvFrAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvFrAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            // VALUE is ignored first so VALUE_MAIN can be published under its name. VALUE_COMPUTED
            // appears as VALUE_TRANSLATED.
            typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RndvFrAu.VALUE);
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            // The RndvFr and RndvFrAuLang members are left out of the exposed type.
            typeConfig.Ignore(x => x.RndvFr);
            typeConfig.Ignore(x => x.RndvFrAuLang);
        }

    }

}
