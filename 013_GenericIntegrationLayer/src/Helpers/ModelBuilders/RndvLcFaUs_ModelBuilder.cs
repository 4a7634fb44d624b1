/*
 * Registers RnD.Model.EF.RndvLcFaUs in the OData model under the RndvLcFaUs entity set, with
 * RndvUs excluded from the exposed type.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLcFaUs_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcFaUs>
    {
        #region Methods

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcFaUs> typeConfig)
        {
            // The two HasKey calls build one composite key, so a row is addressed only by LCFA_ID
            // and US together.
            typeConfig.HasKey(x => x.LCFA_ID);
            typeConfig.HasKey(x => x.US);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvLcFaUs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvLcFaUs>("RndvLcFaUs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcFaUs> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvUs);
        }

        #endregion Methods
    }
}
