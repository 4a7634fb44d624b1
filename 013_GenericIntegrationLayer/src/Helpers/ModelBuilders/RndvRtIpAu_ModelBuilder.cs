/*
 * Exposes RndvRtIpAu records through OData with a six-part key. The main and computed value fields
 * are published under the VALUE names, and linked records and history fields are hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRtIpAu_ModelBuilder : ModelBuilderBase< RndvRtIpAu >
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration< RndvRtIpAu > typeConfig)
		{
			// The key adds AU and AUSEQ to the RndvRtIp key of RT, VERSION, IP and SEQ. All six
			// HasKey calls add to one composite key.
			typeConfig.HasKey(x => x.RT);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.IP);
			typeConfig.HasKey(x => x.SEQ);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);


		}
		protected override EntitySetConfiguration< RndvRtIpAu > RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet< RndvRtIpAu > ("RndvRtIpAu");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration< RndvRtIpAu > typeConfig)
		{
		// Ignoring VALUE frees the name for VALUE_MAIN.
		typeConfig.Ignore(x => x.VALUE);
		typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
		typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
		typeConfig.Ignore(x => x.RndvRtIpAuLang);
		typeConfig.Ignore(x => x.RndvIp);
		typeConfig.Ignore(x => x.EnableHistory);
		typeConfig.Ignore(x => x.TR_SEQ);
		typeConfig.Ignore(x => x.EV_SEQ);
		typeConfig.Ignore(x => x.WHAT);
		typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

		}
	}
}
