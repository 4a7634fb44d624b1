/*
 * Shapes the OData view of RndvWpContent: a three-part key, the "RndvWpContent" entity set and a
 * trimmed property list. RndvWp_ModelBuilder builds it into the same model as RndvWp.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWpContent_ModelBuilder : ModelBuilderBase<RndvWpContent>
    {
        #region ModelBuilderBase
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWpContent> typeConfig)
        {
            // Key parts accumulate, so WP, OBJECT_TYPE and UNIQUE_ID together address one content
            // row.
            typeConfig.HasKey(x => x.WP);
            typeConfig.HasKey(x => x.OBJECT_TYPE);
            typeConfig.HasKey(x => x.UNIQUE_ID);
        }

        protected override EntitySetConfiguration<RndvWpContent> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWpContent>("RndvWpContent");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWpContent> typeConfig)
        {
            // Drops the back-reference to RndvWp and the history fields from the published type.
            typeConfig.Ignore(x => x.RndvWp);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
        #endregion
    }
}
