/*
 * Describes RndvIeSql to the OData EDM model by overriding the ModelBuilderBase hooks. It keys the
 * type on VERSION and IE, publishes it as the "RndvIeSql" entity set, and hides the RndvIe
 * navigation and the history and event fields.
 */
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIeSql_ModelBuilder : ModelBuilderBase<RndvIeSql>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIeSql> typeConfig)
        {
            // Each HasKey call adds one key property, so VERSION and IE together form a composite
            // key.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
        }

        protected override EntitySetConfiguration<RndvIeSql> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIeSql>("RndvIeSql");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIeSql> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvIe);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
