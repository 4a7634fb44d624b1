/*
 * Publishes RndvFmCPs as an OData entity set with a four-part key, exposes LOG_HS_STR under the
 * name LOG_HS, and hides RndvFmMat plus the history fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmCPs_ModelBuilder : ModelBuilderBase<RndvFmCPs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmCPs> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so an entity is addressed by RQ,
            // PR, PR_SEQ and MAT together; a row is unique only in that combination.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.PR_SEQ);
            typeConfig.HasKey(x => x.MAT);
        }

        protected override EntitySetConfiguration<RndvFmCPs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmCPs>("RndvFmCPs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmCPs> typeConfig)
        {
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig
                .Property(x => x.LOG_HS_STR)
                .Name = "LOG_HS";

            typeConfig.Ignore(x => x.RndvFmMat);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
