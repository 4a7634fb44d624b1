/*
 * Publishes RndvEqCt to OData under a three-part key. Raw fields are swapped for their string or
 * main/computed forms, linked objects and history fields are hidden, and no related types are
 * built.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvEqCt_ModelBuilder : ModelBuilderBase<RndvEqCt>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqCt> typeConfig)
		{
			// EQ, VERSION and CT together form the key; each HasKey call adds one part.
			typeConfig.HasKey(x => x.EQ);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.CT);
		}

		protected override EntitySetConfiguration<RndvEqCt> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvEqCt>("RndvEqCt");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqCt> typeConfig)
		{
			// MANUALLY_ENTERED is served from MANUALLY_ENTERED_STR. VALUE_S is split into VALUE_S,
			// taken from VALUE_S_MAIN, and VALUE_S_TRANSLATED, taken from VALUE_S_COMPUTED.
			typeConfig.Ignore(x => x.MANUALLY_ENTERED);
			typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = "MANUALLY_ENTERED";
			typeConfig.Ignore(x => x.VALUE_S);
			typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
			typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";
			typeConfig.Ignore(x => x.RndvEq);
			typeConfig.Ignore(x => x.RndvSc);
			typeConfig.Ignore(x => x.RndvScMe);
			typeConfig.Ignore(x => x.RndvEqCtLang);
			// EnableHistory and the TR_SEQ, EV_SEQ, WHAT and WHAT_DESCRIPTION fields are kept out
			// of metadata and payloads.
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
