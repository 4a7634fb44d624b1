/*
 * Registers RndvRScPaSpb in an OData model through ModelBuilderBase hooks, with a six-part
 * composite key and an entity set named after the type.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScPaSpb_ModelBuilder : ModelBuilderBase<RndvRScPaSpb>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRScPaSpb> typeConfig)
        {
            // All six fields join one composite key, so matching an entity by key needs a value
            // for each of them.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.REANALYSIS);
        }
        protected override EntitySetConfiguration<RndvRScPaSpb> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRScPaSpb>("RndvRScPaSpb");
        }
    }
}
