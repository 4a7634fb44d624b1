/*
 * Registers RnD.Model.EF.RndvLcSs with the OData model: a composite key of LC, VERSION and SS, the
 * RndvLcSs entity set, and a set of members left out of the exposed type.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLcSs_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcSs>
    {
        #region Methods

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcSs> typeConfig)
        {
            typeConfig.HasKey(x => x.LC);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SS);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvLcSs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvLcSs>("RndvLcSs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcSs> typeConfig)
        {
            // Ignored members do not appear in the EDM type, so they are neither returned in OData
            // responses nor usable in queries such as $filter or $select.
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        #endregion Methods
    }
}
