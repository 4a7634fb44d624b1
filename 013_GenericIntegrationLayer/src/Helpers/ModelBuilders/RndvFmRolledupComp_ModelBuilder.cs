/*
 * Registers RndvFmRolledupComp in an OData model with a three-part key of RQ, MAT and COMP, and an
 * entity set named after the class.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // Model builder class
    public class RndvFmRolledupComp_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvFmRolledupComp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvFmRolledupComp> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.MAT);
            typeConfig.HasKey(x => x.COMP);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvFmRolledupComp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvFmRolledupComp>(nameof(RnD.Model.EF.RndvFmRolledupComp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvFmRolledupComp> typeConfig)
        {
            // Only the RndvFmMat and RndvRq members are hidden, and no property is renamed in this
            // builder.
            typeConfig.Ignore(x => x.RndvFmMat);
            typeConfig.Ignore(x => x.RndvRq);
        }

    }

}
