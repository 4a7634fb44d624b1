/*
 * Registers RndvRegSyn as an OData entity set named RndvRegSyn with a composite key of REG plus
 * SY. It hides the bookkeeping fields and both navigation properties, so only scalar link columns
 * are published.
 */
using System.Net.Http;

using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRegSyn_ModelBuilder : ModelBuilderBase<RndvRegSyn>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRegSyn> typeConfig)
		{
			// Each HasKey call adds another key property, so a row is addressed by REG and SY
			// together.
			typeConfig.HasKey(x => x.REG);
			typeConfig.HasKey(x => x.SY);
		}

		protected override EntitySetConfiguration<RndvRegSyn> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvRegSyn>("RndvRegSyn");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvRegSyn> typeConfig)
		{
			typeConfig.Ignore<bool>(x => x.EnableHistory);
			typeConfig.Ignore<decimal>(x => x.TR_SEQ);
			typeConfig.Ignore<decimal>(x => x.EV_SEQ);
			typeConfig.Ignore<string>(x => x.WHAT);
			typeConfig.Ignore<string>(x => x.WHAT_DESCRIPTION);
			// Both navigations are ignored, so the link set does not expose a path back to RndvReg
			// or RndvSyn.
			typeConfig.Ignore<RndvSyn>(x => x.RndvSyn);
			typeConfig.Ignore<RndvReg>(x => x.RndvReg);
		}
	}
}
