/*
 * Registers RndvLoAl in an OData model as an entity set named after the type. The set is keyed on
 * LO and AL together, and several properties are left out of the model. RndvLo_ModelBuilder builds
 * it into the same model as RndvLo.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.CodeDom;
using System.Runtime.CompilerServices;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLoAl_ModelBuilder : ModelBuilderBase<RndvLoAl>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLoAl> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so LO and AL together form a
            // composite key.
            typeConfig.HasKey(x => x.LO);
            typeConfig.HasKey(x => x.AL);

        }

        protected override EntitySetConfiguration<RndvLoAl> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLoAl>(nameof(RndvLoAl));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLoAl> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvAl);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
