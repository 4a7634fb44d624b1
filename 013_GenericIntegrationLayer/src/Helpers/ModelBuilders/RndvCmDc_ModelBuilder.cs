/*
 * Registers the RndvCmDc entity in an OData model with a composite key of CM, DC and DC_VERSION
 * and an entity set named after the type, and keeps the RndvCm member out of the model.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCmDc_ModelBuilder : ModelBuilderBase<RndvCmDc>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCmDc> typeConfig)
        {
            typeConfig.HasKey(x => x.CM);
            typeConfig.HasKey(x => x.DC);
            typeConfig.HasKey(x => x.DC_VERSION);

        }

        protected override EntitySetConfiguration<RndvCmDc> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvCmDc>("RndvCmDc");
		}

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCmDc> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvCm);
        }

    }
}
