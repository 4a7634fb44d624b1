/*
 * Registers RndvRScPaSpa in an OData model through ModelBuilderBase hooks, with a six-part
 * composite key and an entity set named after the type.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScPaSpa_ModelBuilder : ModelBuilderBase<RndvRScPaSpa>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRScPaSpa> typeConfig)
        {
            // Six HasKey calls form one composite key, so two rows count as distinct only when at
            // least one of these fields differs.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.REANALYSIS);
        }
        protected override EntitySetConfiguration<RndvRScPaSpa> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRScPaSpa>("RndvRScPaSpa");
        }
    }
}
