/*
 * Registers the RndvChDpPa entity in an OData model with a composite key of CH, DATAPOINT_SEQ and
 * MEASURE_SEQ and an entity set named after the type, and serves ACTIVE from ACTIVE_STR.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvChDpPa_ModelBuilder : ModelBuilderBase<RndvChDpPa>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvChDpPa> typeConfig)
        {
            typeConfig.HasKey(x => x.CH);
            typeConfig.HasKey(x => x.DATAPOINT_SEQ);
            typeConfig.HasKey(x => x.MEASURE_SEQ);

        }

        protected override EntitySetConfiguration<RndvChDpPa> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvChDpPa>("RndvChDpPa");
		}

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvChDpPa> typeConfig)
        {
            // ACTIVE is removed so that ACTIVE_STR can take its name without a clash, and the
            // RndvCh and RndvScPa members are kept out of the model.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvChDpPa.ACTIVE);
            typeConfig.Ignore(x => x.RndvCh);
            typeConfig.Ignore(x => x.RndvScPa);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
        }
    }
}
