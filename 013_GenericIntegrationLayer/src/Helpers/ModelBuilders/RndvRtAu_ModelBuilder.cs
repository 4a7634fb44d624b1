/*
 * Exposes RndvRtAu records through OData under a four-part key. The main and computed value fields
 * are published under the VALUE names, and linked records and history fields are hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRtAu_ModelBuilder : ModelBuilderBase< RndvRtAu >
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration< RndvRtAu > typeConfig)
		{
			// Repeated HasKey calls build one composite key, so RT, VERSION, AU and AUSEQ together
			// identify a record.
			typeConfig.HasKey(x => x.RT);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);


		}
		protected override EntitySetConfiguration< RndvRtAu > RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet< RndvRtAu > ("RndvRtAu");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration< RndvRtAu > typeConfig)
		{
		// VALUE is dropped so that VALUE_MAIN can take its name without a clash.
		typeConfig.Ignore(x => x.VALUE);
		typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
		typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
		typeConfig.Ignore(x => x.RndvRt);
		typeConfig.Ignore(x => x.RndvRtAuLang);
		typeConfig.Ignore(x => x.EnableHistory);
		typeConfig.Ignore(x => x.TR_SEQ);
		typeConfig.Ignore(x => x.EV_SEQ);
		typeConfig.Ignore(x => x.WHAT);
		typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

		}
	}
}
