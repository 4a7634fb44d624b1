/*
 * Registers the RndvPlScMeCell entity as the set "RndvPlScMeCell" with an eleven-part composite
 * key and hides its RndvPl member. It is built from the RndvPlSc builder's BuildRelatedEntities,
 * on the same model builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlScMeCell_ModelBuilder : ModelBuilderBase<RndvPlScMeCell>
    {
        #region Implementation of ModelBuilderBase

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlScMeCell> typeConfig)
        {
            // Each HasKey call adds one property, so an entity is identified only when all eleven
            // values, from PL through CELL, are given.
            typeConfig.HasKey(x => x.PL);
            typeConfig.HasKey(x => x.COLNR);
            typeConfig.HasKey(x => x.ROWNR);
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.CELL);
        }

        protected override EntitySetConfiguration<RndvPlScMeCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlScMeCell>("RndvPlScMeCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlScMeCell> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvPl);
        }

        #endregion
    }
}
