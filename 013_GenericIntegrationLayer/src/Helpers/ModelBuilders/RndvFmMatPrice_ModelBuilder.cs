/*
 * Configures RndvFmMatPrice for the OData model the same way as RndvFmMatAu. It sets a composite
 * key, an entity set named after the type, and LOG_HS served from LOG_HS_STR, while the RndvFmMat
 * navigation and the history fields are hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmMatPrice_ModelBuilder : ModelBuilderBase<RndvFmMatPrice>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmMatPrice> typeConfig)
        {
            // Five HasKey calls make a five-part key; it uses MAT_UNIQUE_ID rather than MAT, so a
            // price row is addressed by RQ, MAT_UNIQUE_ID, PC, LO and PC_TYPE_ID.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.MAT_UNIQUE_ID);
            typeConfig.HasKey(x => x.PC);
            typeConfig.HasKey(x => x.LO);
            typeConfig.HasKey(x => x.PC_TYPE_ID);
        }

        protected override EntitySetConfiguration<RndvFmMatPrice> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmMatPrice>(typeof(RndvFmMatPrice).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmMatPrice> typeConfig)
        {
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvFmMatPrice.LOG_HS);
            // Dropping RndvFmMat keeps the parent material navigation out of this entity type.
            typeConfig.Ignore(x => x.RndvFmMat);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
