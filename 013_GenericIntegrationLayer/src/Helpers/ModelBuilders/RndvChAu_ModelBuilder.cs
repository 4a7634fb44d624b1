/*
 * Registers the RndvChAu entity in an OData model with a composite key and an entity set named
 * after the type, and exposes VALUE_MAIN as VALUE and VALUE_COMPUTED as VALUE_TRANSLATED.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvChAu_ModelBuilder : ModelBuilderBase<RndvChAu>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvChAu> typeConfig)
        {
            // Each HasKey call adds one key property, so CH, AU and AUSEQ together identify an
            // entity.
            typeConfig.HasKey(x => x.CH);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);

        }

        protected override EntitySetConfiguration<RndvChAu> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvChAu>("RndvChAu");
		}

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvChAu> typeConfig)
        {
            // VALUE is hidden so that VALUE_MAIN can take its name without two properties sharing
            // one name.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RndvChAu.VALUE);
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvCh);
            typeConfig.Ignore(x => x.RndvChAuLang);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
        }
    }
}
