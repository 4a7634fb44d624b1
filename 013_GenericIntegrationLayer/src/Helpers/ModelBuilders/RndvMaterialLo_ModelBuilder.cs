/*
 * Configures RndvMaterialLo for the OData model with a composite key of MA and LO and an entity
 * set of the same name. It hides the RndvMaterial navigation and the EnableHistory, TR_SEQ,
 * EV_SEQ, WHAT and WHAT_DESCRIPTION members.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMaterialLo_ModelBuilder : ModelBuilderBase<RndvMaterialLo>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMaterialLo> typeConfig)
        {
            typeConfig.HasKey(x => x.MA);
            typeConfig.HasKey(x => x.LO);
        }

        protected override EntitySetConfiguration<RndvMaterialLo> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMaterialLo>("RndvMaterialLo");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMaterialLo> typeConfig)
        {
            typeConfig.Ignore(x => x.ACTIVE);
            // ACTIVE is ignored so that ACTIVE_STR can be published under the name ACTIVE in its
            // place.
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.RndvMaterial);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
