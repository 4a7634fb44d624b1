/*
 * Registers RndvWt keyed by WT plus VERSION, reshapes many of its properties for the OData view,
 * then builds entity sets for three related types. Flag and type fields are replaced by their
 * string forms under the original names, and the description fields are split into a main value
 * and a translated value.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{

	public class RndvWt_ModelBuilder : ModelBuilderBase<RndvWt>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWt> typeConfig)
		{
			typeConfig.HasKey(x => x.WT);
			typeConfig.HasKey(x => x.VERSION);
		}

		protected override EntitySetConfiguration<RndvWt> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvWt>("RndvWt");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvWt> typeConfig)
		{
			typeConfig.Ignore(x => x.INHERIT_AU);
			// The raw property is ignored first so its string version can take over the name; each
			// pair below follows the same pattern.
			typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

			typeConfig.Ignore(x => x.LOG_HS);
			typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

			typeConfig.Ignore(x => x.ALLOW_MODIFY);
			typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

			typeConfig.Ignore(x => x.ACTIVE);
			typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

			typeConfig.Ignore(x => x.ALLOW_ANY_IP);
			typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";

			typeConfig.Ignore(x => x.WT_TP);
			typeConfig.Property(x => x.WT_TP_STR).Name = "WT_TP";

			typeConfig.Ignore(x => x.AR);
			typeConfig.Property(x => x.AR_STR).Name = "AR";

			typeConfig.Ignore(x => x.TRANSFERRED);
			typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

			typeConfig.Ignore(x => x.SHORT_DESC);
			// One source name yields two exposed properties: SHORT_DESC holds the main text and
			// SHORT_DESC_TRANSLATED holds the computed text. DESCRIPTION below is split the same
			// way.
			typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
			typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

			typeConfig.Ignore(x => x.DESCRIPTION);
			typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
			typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

			typeConfig.Ignore(x => x.RndvWtAc);
			typeConfig.Ignore(x => x.RndvWs);
			typeConfig.Ignore(x => x.RndvWtLang);

			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		}

		/// <summary>
		/// Runs after this type's own setup is complete and gives RndvWtAu, RndvWtRows and RndvWtIp
		/// their entity sets.
		/// </summary>
		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			new RndvWtAu_ModelBuilder().BuildModel(builder);
			new RndvWtRows_ModelBuilder().BuildModel(builder);
			new RndvWtIp_ModelBuilder().BuildModel(builder);
		}
	}
}
