/*
 * Registers RndvIpIeFormula in an OData model under an entity set of the same name, keyed by five
 * properties that are added one by one through HasKey. There is no IgnoreProperties override, so
 * this class hides or renames nothing itself.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIeFormula_ModelBuilder : ModelBuilderBase<RndvIpIeFormula>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIeFormula> typeConfig)
        {
            typeConfig.HasKey(x => x.ID);
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.IP_VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.IE_SEQ);
        }

        protected override EntitySetConfiguration<RndvIpIeFormula> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIeFormula>("RndvIpIeFormula");
        }

    }
}
