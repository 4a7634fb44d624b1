/*
 * Exposes RndvRqIiPpsgAu as the entity set RndvRqIiPpsgAu, keyed by five properties; only the key
 * and entity set hooks of ModelBuilderBase are overridden.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqIiPpsgAu_ModelBuilder : ModelBuilderBase<RndvRqIiPpsgAu>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvRqIiPpsgAu> typeConfig)
        {
            // AU_VERSION is part of the key, so rows that differ only in version are distinct
            // entities.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AU_VERSION);
        }

        protected override EntitySetConfiguration<RndvRqIiPpsgAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqIiPpsgAu>("RndvRqIiPpsgAu");
        }
    }
}
