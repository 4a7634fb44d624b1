/*
 * Registers RndvRScPaSpc in an OData model through ModelBuilderBase hooks, with a six-part
 * composite key and an entity set named after the type.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScPaSpc_ModelBuilder : ModelBuilderBase<RndvRScPaSpc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRScPaSpc> typeConfig)
        {
            // These calls add to a single composite key, so a row is identified only by all six
            // values together.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.REANALYSIS);
        }

        protected override EntitySetConfiguration<RndvRScPaSpc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRScPaSpc>("RndvRScPaSpc");
        }

    }
}
