/*
 * Registers RnD.Model.EF.RndvLcLcType with the OData model under a three-property key of LC,
 * VERSION and LCTYPE, exposes it as the RndvLcLcType entity set, and hides several members from
 * the exposed type.
 */
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLcLcType_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcLcType>
    {
        #region Methods

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcLcType> typeConfig)
        {
            // HasKey adds to the key on each call, so the three calls form one composite key
            // rather than the last one winning.
            typeConfig.HasKey(x => x.LC);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.LCTYPE);
        }
        protected override EntitySetConfiguration<RnD.Model.EF.RndvLcLcType> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvLcLcType>("RndvLcLcType");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcLcType> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvLcType);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        #endregion Methods
    }
}
