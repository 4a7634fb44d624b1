/*
 * Configures how RndvReg appears in the OData model: an entity set named RndvReg keyed on REG.
 * Flag and text columns are swapped for their string or split variants, which take the original
 * names. Bookkeeping fields are hidden, and the RndvRegSyn set is built into the same builder.
 */
using System.Net.Http;

using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvReg_ModelBuilder : ModelBuilderBase<RndvReg>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvReg> typeConfig)
		{
			typeConfig.HasKey(x => x.REG);
		}

		protected override EntitySetConfiguration<RndvReg> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvReg>("RndvReg");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvReg> typeConfig)
		{
			// Each flag is ignored and its _STR counterpart is renamed to the flag's name, so
			// clients see ACTIVE in its string form. Ignoring first keeps two properties from
			// sharing one name.
			typeConfig.Ignore(x => x.ACTIVE);
			typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

			typeConfig.Ignore(x => x.ALLOW_MODIFY);
			typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

			typeConfig.Ignore(x => x.LOG_HS);
			typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

			typeConfig.Ignore(x => x.TRANSFERRED);
			typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

			typeConfig.Ignore(x => x.SHORT_DESC);
			// SHORT_DESC is split in two: the _MAIN value takes the plain name and the _COMPUTED
			// value is published with a _TRANSLATED suffix.
			typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
			typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

			typeConfig.Ignore(x => x.DESCRIPTION);
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

			typeConfig.Ignore<bool>(x => x.EnableHistory);
			typeConfig.Ignore<decimal>(x => x.TR_SEQ);
			typeConfig.Ignore<decimal>(x => x.EV_SEQ);
			typeConfig.Ignore<string>(x => x.WHAT);
			typeConfig.Ignore<string>(x => x.WHAT_DESCRIPTION);
			typeConfig.Ignore(x => x.RndvRegLang);
		}

		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			// Passes the same builder on, so RndvRegSyn's entity set is added to this model rather
			// than a separate one.
			new RndvRegSyn_ModelBuilder().BuildModel(builder);
		}
	}
}
