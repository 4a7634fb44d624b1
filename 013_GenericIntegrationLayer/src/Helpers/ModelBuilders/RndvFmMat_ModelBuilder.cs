/*
 * Describes the RndvFmMat entity to an OData model through the hooks of ModelBuilderBase. It
 * supplies a composite key, an entity set named after the class, and the properties to hide or
 * rename. It also runs the builders of two related entities against the same ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // Model builder class
    public class RndvFmMat_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvFmMat>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvFmMat> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so RQ and UNIQUE_ID together
            // identify a single entity.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.UNIQUE_ID);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvFmMat> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvFmMat>(nameof(RnD.Model.EF.RndvFmMat));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvFmMat> typeConfig)
        {
            // Each raw flag is dropped and its _STR twin takes the flag's name, so clients read
            // IS_MAKEUP and the others as string values. Ignoring the original first keeps two
            // properties from sharing one name.
            typeConfig.Ignore(x => x.IS_MAKEUP);
            typeConfig.Property(x => x.IS_MAKEUP_STR).Name = nameof(RndvFmMat.IS_MAKEUP);
            typeConfig.Ignore(x => x.IS_PINNED);
            typeConfig.Property(x => x.IS_PINNED_STR).Name = nameof(RndvFmMat.IS_PINNED);
            typeConfig.Ignore(x => x.ITEM_CHANGED);
            typeConfig.Property(x => x.ITEM_CHANGED_STR).Name = nameof(RndvFmMat.ITEM_CHANGED);
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvFmMat.LOG_HS);

            typeConfig.Ignore(x => x.RndvFmComp);
            typeConfig.Ignore(x => x.RndvFmCPs);
            typeConfig.Ignore(x => x.RndvFmPs);
            typeConfig.Ignore(x => x.RndvFmRolledupComp);
            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both builders receive the same ODataModelBuilder, so their configuration joins the
            // model being built here.
            new RndvFmMatAu_ModelBuilder().BuildModel(builder);

            new RndvFmMatPrice_ModelBuilder().BuildModel(builder);
        }
    }

}
