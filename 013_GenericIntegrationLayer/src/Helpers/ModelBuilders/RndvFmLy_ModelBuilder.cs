/*
 * Configures RndvFmLy for the OData model with a composite key, an entity set named after the
 * type, and LY_TP served from its string form. It also registers the details entity on the same
 * builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmLy_ModelBuilder : ModelBuilderBase<RndvFmLy>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmLy> typeConfig)
        {
            // Three HasKey calls build the composite key RQ, LY, LY_VERSION; RndvFmLyDetails
            // repeats these three and adds SEQ.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.LY);
            typeConfig.HasKey(x => x.LY_VERSION);
        }

        protected override EntitySetConfiguration<RndvFmLy> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmLy>(typeof(RndvFmLy).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmLy> typeConfig)
        {
            typeConfig.Ignore(x => x.LY_TP);
            typeConfig.Property(x => x.LY_TP_STR).Name = nameof(RndvFmLy.LY_TP);
            typeConfig.Ignore(x => x.RndvRq);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Registers RndvFmLyDetails on the same builder instance, so both entity sets end up
            // in one model.
            new RndvFmLyDetails_ModelBuilder().BuildModel(builder);
        }
    }
}
