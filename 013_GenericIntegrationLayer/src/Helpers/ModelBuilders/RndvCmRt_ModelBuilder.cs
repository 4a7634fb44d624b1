/*
 * Registers the RndvCmRt entity in an OData model with a composite key of CM, RT and RT_VERSION
 * and an entity set named after the type.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCmRt_ModelBuilder : ModelBuilderBase<RndvCmRt>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCmRt> typeConfig)
        {
            typeConfig.HasKey(x => x.CM);
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.RT_VERSION);

        }

        protected override EntitySetConfiguration<RndvCmRt> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvCmRt>("RndvCmRt");
		}

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCmRt> typeConfig)
        {
            // This builder only removes members and renames nothing: the RndvCm member and the
            // fields EnableHistory, TR_SEQ, EV_SEQ, WHAT and WHAT_DESCRIPTION never appear in the
            // model.
            typeConfig.Ignore(x => x.RndvCm);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }
}
