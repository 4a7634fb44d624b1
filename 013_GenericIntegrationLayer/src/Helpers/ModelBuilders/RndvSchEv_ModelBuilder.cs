using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Model builder registry for RndvSchEv.
    /// </summary>
    public class RndvSchEv_ModelBuilder : ModelBuilderBase<RndvSchEv>
    {
        /// <summary>
        /// Registers the model's entity keys.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSchEv> typeConfig)
        {
            // SCH and EV form the key here, while info fields add IC, ICNODE and IINODE.
            typeConfig.HasKey(x => x.SCH);
            typeConfig.HasKey(x => x.EV);
        }

        /// <summary>
        /// Registers the entity set.
        /// </summary>
        protected override EntitySetConfiguration<RndvSchEv> RegisterEntitySet(ODataModelBuilder builder)
        {
            // This name is the URL segment clients query.
            return builder.EntitySet<RndvSchEv>("RndvSchEv");
        }

        /// <summary>
        /// Removes unwanted properties.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSchEv> typeConfig)
        {
            // Each coded field is ignored first so its _STR text form can take the original name
            // without a collision.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            
            // Navigation links are hidden, so test plans and related items are reached only
            // through their own entity sets.
            typeConfig.Ignore(x => x.RndvSchEvTestPlan);
            typeConfig.Ignore(x => x.RndvSchEvAc);
            typeConfig.Ignore(x => x.RndvEt);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // END_CALCULATED is kept off the published model along with the internal tracking
            // fields.
            typeConfig.Ignore(x => x.END_CALCULATED);
        }
    }
}
