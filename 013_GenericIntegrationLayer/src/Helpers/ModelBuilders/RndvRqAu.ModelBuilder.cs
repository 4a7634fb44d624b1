/*
 * Publishes RndvRqAu as an OData entity set with a composite key of RQ, AU and AUSEQ. VALUE is
 * exposed in a main and a translated form, while the language collection and bookkeeping fields
 * are hidden.
 */
using System.Net.Http;

using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvRqAu_ModelBuilder : ModelBuilderBase<RndvRqAu>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqAu> typeConfig)
		{
			// Keys accumulate across calls, so all three values together identify one row.
			typeConfig.HasKey(x => x.RQ);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);
		}

		protected override EntitySetConfiguration<RndvRqAu> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvRqAu>("RndvRqAu");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqAu> typeConfig)
		{
			// VALUE is dropped and replaced by VALUE_MAIN under the plain name and by
			// VALUE_COMPUTED as VALUE_TRANSLATED. Ignoring first leaves the VALUE name free.
			typeConfig.Ignore(x => x.VALUE);
			typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
			typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
			typeConfig.Ignore(x => x.RndvRqAuLang);

			typeConfig.Ignore<bool>(x => x.EnableHistory);
			typeConfig.Ignore<decimal>(x => x.TR_SEQ);
			typeConfig.Ignore<decimal>(x => x.EV_SEQ);
			typeConfig.Ignore<string>(x => x.WHAT);
			typeConfig.Ignore<string>(x => x.WHAT_DESCRIPTION);
			typeConfig.Ignore(x => x.WHY);
		}
	}
}
