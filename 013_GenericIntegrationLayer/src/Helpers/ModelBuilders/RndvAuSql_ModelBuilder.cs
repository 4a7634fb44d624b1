/*
 * Describes how RndvAuSql entities appear in the OData model: which properties form the key, the
 * entity set name, and which properties are left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvAuSql_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvAuSql>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvAuSql> typeConfig)
        {
            // Each HasKey call adds a key property, so AU and VERSION together form a composite
            // key.
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvAuSql> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvAuSql>("RndvAuSql");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvAuSql> typeConfig)
        {
            // Ignored properties are left out of the OData model.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
