/*
 * Configures the OData model for RndvCompAu with a four-part key and an entity set named
 * RndvCompAu. It replaces the raw VALUE property with its main and computed variants.
 */
using LorriVio.RALSATO.Common;
using RnD.Common.Enums;
using GenericIntegrationLayer.Helpers;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCompAu_ModelBuilder : ModelBuilderBase<RndvCompAu>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvCompAu> typeConfig)
        {
            // CP, VERSION, AU and AUSEQ together form the composite key.
            typeConfig.HasKey(x => x.CP);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvCompAu>  RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCompAu>("RndvCompAu");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvCompAu> typeConfig)
        {
            // VALUE must be dropped first, or VALUE and the renamed VALUE_MAIN would both carry
            // the name VALUE in the model.
            typeConfig.Ignore(x => x.VALUE);
			typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RndvCompAu.VALUE);
			// The computed variant is exposed under the name VALUE_TRANSLATED.
			typeConfig.Property(x => x.VALUE_COMPUTED).Name = $"{nameof(RndvCompAu.VALUE)}_TRANSLATED";
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
			typeConfig.Ignore(x => x.RndvComp);
					typeConfig.Ignore(x => x.RndvCompAuLang);
					}


    }
}
