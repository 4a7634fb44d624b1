/*
 * Registers RndvLoAu as an OData entity set keyed on LO, AU and AUSEQ. VALUE_MAIN is published
 * under the name VALUE and VALUE_COMPUTED as VALUE_TRANSLATED. RndvLo_ModelBuilder builds it
 * alongside RndvLo.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.CodeDom;
using System.Runtime.CompilerServices;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLoAu_ModelBuilder : ModelBuilderBase<RndvLoAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLoAu> typeConfig)
        {
            typeConfig.HasKey(x => x.LO);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);

        }

        protected override EntitySetConfiguration<RndvLoAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLoAu>(nameof(RndvLoAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLoAu> typeConfig)
        {
            // Ignoring VALUE frees its name for VALUE_MAIN, so clients see only one property
            // called VALUE.
            typeConfig.Ignore(x => x.VALUE);

            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvLoAuLang);
        }
    }
}
