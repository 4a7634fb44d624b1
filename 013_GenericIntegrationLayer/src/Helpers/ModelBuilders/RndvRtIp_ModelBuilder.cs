/*
 * Exposes RndvRtIp records through OData under a four-part key. Flag fields are published as their
 * string variants under the original names, and DSP_TITLE as main and translated forms. Building
 * this type also builds RndvRtIpAu into the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRtIp_ModelBuilder : ModelBuilderBase< RndvRtIp >
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration< RndvRtIp > typeConfig)
		{
			typeConfig.HasKey(x => x.RT);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.IP);
			typeConfig.HasKey(x => x.SEQ);


		}
		protected override EntitySetConfiguration< RndvRtIp > RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet< RndvRtIp > ("RndvRtIp");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration< RndvRtIp > typeConfig)
		{
		// Each raw field is ignored so its _STR variant can reuse the name without two properties
		// colliding.
		typeConfig.Ignore(x => x.FREQ_TP);
		typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
		typeConfig.Ignore(x => x.INVERT_FREQ);
		typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";
		typeConfig.Ignore(x => x.INHERIT_AU);
		typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
		typeConfig.Ignore(x => x.IS_PROTECTED);
		typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
		typeConfig.Ignore(x => x.HIDDEN);
		typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
		typeConfig.Ignore(x => x.DSP_TITLE);
		typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
		typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
		typeConfig.Ignore(x => x.RndvRtIpLang);
		typeConfig.Ignore(x => x.EnableHistory);
		typeConfig.Ignore(x => x.TR_SEQ);
		typeConfig.Ignore(x => x.EV_SEQ);
		typeConfig.Ignore(x => x.WHAT);
		typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

		}
		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{

		// A fresh builder is created on each call and handed the shared ODataModelBuilder, so the
		// RndvRtIpAu entity set is added alongside this one.
		new RndvRtIpAu_ModelBuilder().BuildModel(builder);
		}
	}
}
