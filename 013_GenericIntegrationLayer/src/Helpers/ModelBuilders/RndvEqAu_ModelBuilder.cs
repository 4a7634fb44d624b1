/*
 * Maps RndvEqAu into the OData model with a four-part key and an entity set of the same name. It
 * also exposes a main and a translated value, and registers no related types.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvEqAu_ModelBuilder : ModelBuilderBase<RndvEqAu>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqAu> typeConfig)
		{
			// EQ, VERSION, AU and AUSEQ are added in turn and together form the composite key, so
			// a single row is addressed only with all four values.
			typeConfig.HasKey(x => x.EQ);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);
		}

		protected override EntitySetConfiguration<RndvEqAu> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvEqAu>("RndvEqAu");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqAu> typeConfig)
		{
			// VALUE itself is hidden. VALUE_MAIN takes over its name, and VALUE_COMPUTED is
			// exposed as VALUE_TRANSLATED.
			typeConfig.Ignore(x => x.VALUE);
			typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
			typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
			typeConfig.Ignore(x => x.RndvEq);
			typeConfig.Ignore(x => x.RndvEqAuLang);
			// EnableHistory and the sequence and WHAT fields are kept out of the EDM.
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		}


		protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
		}
	}
}
