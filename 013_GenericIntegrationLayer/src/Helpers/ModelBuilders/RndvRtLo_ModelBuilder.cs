/*
 * Exposes RndvRtLo records through OData with no renamed fields, only hidden linked records and
 * history fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRtLo_ModelBuilder : ModelBuilderBase< RndvRtLo >
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration< RndvRtLo > typeConfig)
		{
			// The four HasKey calls form one composite key, so a record is found by RT, VERSION,
			// LO_TYPE and SEQUENCE together.
			typeConfig.HasKey(x => x.RT);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.LO_TYPE);
			typeConfig.HasKey(x => x.SEQUENCE);


		}
		protected override EntitySetConfiguration< RndvRtLo > RegisterEntitySet(ODataModelBuilder builder)
		{
			// The entity set name is the segment clients use to address these records.
			return builder.EntitySet< RndvRtLo > ("RndvRtLo");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration< RndvRtLo > typeConfig)
		{
		typeConfig.Ignore(x => x.RndvLo);
		typeConfig.Ignore(x => x.RndvLoType);
		typeConfig.Ignore(x => x.RndvRt);
		typeConfig.Ignore(x => x.EnableHistory);
		typeConfig.Ignore(x => x.TR_SEQ);
		typeConfig.Ignore(x => x.EV_SEQ);
		typeConfig.Ignore(x => x.WHAT);
		typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

		}
	}
}
