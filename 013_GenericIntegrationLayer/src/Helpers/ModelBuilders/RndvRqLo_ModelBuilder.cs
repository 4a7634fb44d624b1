/*
 * Describes the RndvRqLo entity to an OData model. It has a three-part key of RQ, LO_TYPE and
 * SEQUENCE, an entity set named RndvRqLo, and a set of properties that are left out of the model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqLo_ModelBuilder : ModelBuilderBase<RndvRqLo>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqLo> typeConfig)
        {
            // Each HasKey call adds one more property to the key rather than replacing it, so
            // these three calls together form one composite key.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.LO_TYPE);
            typeConfig.HasKey(x => x.SEQUENCE);
        }

        protected override EntitySetConfiguration<RndvRqLo> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqLo>("RndvRqLo");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqLo> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvLoType);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
