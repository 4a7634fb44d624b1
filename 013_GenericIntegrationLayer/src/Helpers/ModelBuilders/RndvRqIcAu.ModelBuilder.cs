/*
 * Publishes RndvRqIcAu as an OData entity set keyed on RQ, IC, ICNODE, AU and AUSEQ. VALUE is
 * exposed as a main and a translated property, and the language collection plus bookkeeping fields
 * are hidden.
 */
using System.Net.Http;

using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRqIcAu_ModelBuilder : ModelBuilderBase<RndvRqIcAu>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqIcAu> typeConfig)
		{
			// The five HasKey calls build one composite key, so all five values together address a
			// single row.
			typeConfig.HasKey(x => x.RQ);
			typeConfig.HasKey(x => x.IC);
			typeConfig.HasKey(x => x.ICNODE);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);
		}

		protected override EntitySetConfiguration<RndvRqIcAu> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvRqIcAu>("RndvRqIcAu");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqIcAu> typeConfig)
		{
			// VALUE itself is removed so VALUE_MAIN can take its name, and VALUE_COMPUTED is
			// published as VALUE_TRANSLATED beside it.
			typeConfig.Ignore(x => x.VALUE);
			typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
			typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
			typeConfig.Ignore(x => x.RndvRqIcAuLang);

			// EnableHistory, TR_SEQ, EV_SEQ, WHAT, WHAT_DESCRIPTION and WHY are removed from the
			// published entity type.
			typeConfig.Ignore<bool>(x => x.EnableHistory);
			typeConfig.Ignore<decimal>(x => x.TR_SEQ);
			typeConfig.Ignore<decimal>(x => x.EV_SEQ);
			typeConfig.Ignore<string>(x => x.WHAT);
			typeConfig.Ignore<string>(x => x.WHAT_DESCRIPTION);
			typeConfig.Ignore(x => x.WHY);
		}
	}
}
