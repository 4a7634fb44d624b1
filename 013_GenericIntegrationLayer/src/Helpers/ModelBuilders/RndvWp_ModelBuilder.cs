/*
 * Shapes the OData view of RndvWp, keyed by WP alone, and pulls its two child types into the same
 * model. Several flags and texts are published through string or language-specific variants that
 * take over the raw members' names, while navigation collections and history fields are hidden.
 * BuildRelatedEntities hands the caller's ODataModelBuilder to the RndvWpAu and RndvWpContent
 * builders, so all three entity sets end up in one model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWp_ModelBuilder : ModelBuilderBase<RndvWp>
    {
        #region ModelBuilderBase
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWp> typeConfig)
        {
            typeConfig.HasKey(x => x.WP);
        }

        protected override EntitySetConfiguration<RndvWp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWp>("RndvWp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWp> typeConfig)
        {
            // Each raw member is ignored before its _STR variant takes its name, so no name is
            // used twice.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.SHORT_DESC);
            // SHORT_DESC_MAIN takes the plain name and SHORT_DESC_COMPUTED becomes
            // SHORT_DESC_TRANSLATED, and DESCRIPTION follows the same pattern.
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.RndvWpAc);
            typeConfig.Ignore(x => x.RndvWpLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvWpAu_ModelBuilder().BuildModel(builder);
            new RndvWpContent_ModelBuilder().BuildModel(builder);
        }
        #endregion
    }
}
