/*
 * Describes the list-field entity, which links a system code to a list type, for the OData model.
 * It declares a three-part key and an entity set, and strips navigations and event fields from the
 * published type. It overrides no related-entity or action step.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Enfoque ModelBuilding para CAMPOS DE LISTAS (Relaciones SISTEMA -> CAMPO -> LISTA)
    /// </summary>
    public class RndvScLo_ModelBuilder : ModelBuilderBase<RndvScLo>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScLo> typeConfig)
        {
            // SC, LO_TYPE and SEQUENCE together form the key. One code can therefore hold many
            // entries per list type, each told apart by SEQUENCE.
            typeConfig.HasKey<decimal>(x => x.SC);
            typeConfig.HasKey<decimal>(x => x.LO_TYPE);
            typeConfig.HasKey<decimal>(x => x.SEQUENCE);
        }

        protected override EntitySetConfiguration<RndvScLo> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScLo>("RndvScLo");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScLo> typeConfig)
        {
            // Navegaciones:
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvLoType);

            typeConfig.Ignore(x => x.RndvSc);
            typeConfig.Ignore(x => x.EnableHistory);

            // External use fields manage:
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
