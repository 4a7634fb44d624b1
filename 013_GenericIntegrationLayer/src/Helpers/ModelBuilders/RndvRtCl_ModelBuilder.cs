/*
 * Exposes RndvRtCl records through OData keyed by RT_CL alone. Several raw fields are swapped for
 * their string or main variants under the original names, and linked records and history fields
 * are hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRtCl_ModelBuilder : ModelBuilderBase< RndvRtCl >
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration< RndvRtCl > typeConfig)
		{
			typeConfig.HasKey(x => x.RT_CL);


		}
		protected override EntitySetConfiguration< RndvRtCl > RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet< RndvRtCl > ("RndvRtCl");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration< RndvRtCl > typeConfig)
		{
		// Each raw field is ignored before its variant takes its name, because two exposed
		// properties cannot share one name. LOG_HS, DESCRIPTION and TRANSFERRED all follow this
		// pattern.
		typeConfig.Ignore(x => x.LOG_HS);
		typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
		typeConfig.Ignore(x => x.DESCRIPTION);
		typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
		typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
		typeConfig.Ignore(x => x.RndvRq);
		typeConfig.Ignore(x => x.RndvRt);
		typeConfig.Ignore(x => x.RndvRtClLang);
		typeConfig.Ignore(x => x.EnableHistory);
		typeConfig.Ignore(x => x.TR_SEQ);
		typeConfig.Ignore(x => x.EV_SEQ);
		typeConfig.Ignore(x => x.WHAT);
		typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		typeConfig.Ignore(x => x.TRANSFERRED);
		typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

		}
	}
}
