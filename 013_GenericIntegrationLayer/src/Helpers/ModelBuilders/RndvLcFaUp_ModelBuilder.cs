/*
 * Registers RnD.Model.EF.RndvLcFaUp in the OData model under the RndvLcFaUp entity set, with
 * RndvUp excluded from the exposed type.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLcFaUp_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcFaUp>
    {
        #region Methods

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcFaUp> typeConfig)
        {
            // Both HasKey calls add to the same key, so an entity is addressed by the pair LCFA_ID
            // and UP.
            typeConfig.HasKey(x => x.LCFA_ID);
            typeConfig.HasKey(x => x.UP);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvLcFaUp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvLcFaUp>("RndvLcFaUp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcFaUp> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvUp);
        }

        #endregion Methods
    }
}
