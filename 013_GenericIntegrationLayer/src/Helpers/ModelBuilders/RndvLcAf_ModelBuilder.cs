/*
 * Describes the RnD.Model.EF.RndvLcAf entity to the OData model builder: it sets a composite key,
 * names the entity set, and drops several members from the exposed type.
 */
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvLcAf_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcAf>
	{
		#region Methods

		protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcAf> typeConfig)
		{
			// Successive HasKey calls add to one key rather than replace it, giving a six-property
			// composite key from LC through SEQ.
			typeConfig.HasKey(x => x.LC);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.SS_FROM);
			typeConfig.HasKey(x => x.SS_TO);
			typeConfig.HasKey(x => x.TR_NO);
			typeConfig.HasKey(x => x.SEQ);
		}
		protected override EntitySetConfiguration<RnD.Model.EF.RndvLcAf> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RnD.Model.EF.RndvLcAf>("RndvLcAf");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcAf> typeConfig)
		{
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.RndvLcTr);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);

			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

		}

		#endregion Methods
	}
}
