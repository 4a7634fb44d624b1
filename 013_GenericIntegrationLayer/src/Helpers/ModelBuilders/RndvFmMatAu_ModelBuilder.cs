/*
 * Configures RndvFmMatAu for the OData model through the ModelBuilderBase hooks. It sets a
 * four-part composite key, an entity set named RndvFmMatAu, and LOG_HS served from its string
 * twin, leaving out the navigation and history fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmMatAu_ModelBuilder : ModelBuilderBase<RndvFmMatAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmMatAu> typeConfig)
        {
            // RQ, MAT, AU and AUSEQ together form the key, one HasKey call per part.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.MAT);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvFmMatAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmMatAu>(typeof(RndvFmMatAu).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmMatAu> typeConfig)
        {
            // LOG_HS is ignored first so that LOG_HS_STR can take its name without two properties
            // sharing it.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvFmMatAu.LOG_HS);
            typeConfig.Ignore(x => x.RndvFmMat);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
