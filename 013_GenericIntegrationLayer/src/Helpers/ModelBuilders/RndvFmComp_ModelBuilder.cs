/*
 * Publishes RndvFmComp as an OData entity set keyed on RQ, MAT and UNIQUE_ID, renames LOG_HS_STR
 * to LOG_HS after hiding the raw LOG_HS, and leaves RndvRq, RndvFmMat and the history fields out
 * of the model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmComp_ModelBuilder : ModelBuilderBase<RndvFmComp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmComp> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.MAT);
            typeConfig.HasKey(x => x.UNIQUE_ID);
        }

        protected override EntitySetConfiguration<RndvFmComp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmComp>("RndvFmComp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmComp> typeConfig)
        {
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig
                .Property(x => x.LOG_HS_STR)
                .Name = "LOG_HS";

            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.RndvFmMat);
            // EnableHistory, WHAT, WHAT_DESCRIPTION and TR_SEQ and EV_SEQ (the key of RndvEv) are
            // hidden here, so none of them can be queried through this set.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
