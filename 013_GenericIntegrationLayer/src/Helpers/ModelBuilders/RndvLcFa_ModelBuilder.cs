/*
 * Registers RnD.Model.EF.RndvLcFa with the OData model: a five-property composite key, the
 * RndvLcFa entity set, and a property map that hides several members and swaps two of them for
 * their _STR counterparts under the original names.
 */
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvLcFa_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcFa>
	{
		#region Methods

		protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcFa> typeConfig)
		{
			typeConfig.HasKey(x => x.LC);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.SS_TO);
			typeConfig.HasKey(x => x.TR_NO);
			typeConfig.HasKey(x => x.LCFA_TP);
		}
		protected override EntitySetConfiguration<RnD.Model.EF.RndvLcFa> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RnD.Model.EF.RndvLcFa>("RndvLcFa");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcFa> typeConfig)
		{
			// Ignoring SIGN_REQUIRED and NOTIF_REQUIRED frees their names, so the _STR properties
			// are published as SIGN_REQUIRED and NOTIF_REQUIRED in their place, and clients see
			// the _STR values.
			typeConfig.Ignore(x => x.SIGN_REQUIRED);
			typeConfig.Property(x => x.SIGN_REQUIRED_STR).Name = "SIGN_REQUIRED";
			typeConfig.Ignore(x => x.NOTIF_REQUIRED);
			typeConfig.Property(x => x.NOTIF_REQUIRED_STR).Name = "NOTIF_REQUIRED";
			typeConfig.Ignore(x => x.RndvLcTr);
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);

			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		}

		#endregion Methods
	}
}
