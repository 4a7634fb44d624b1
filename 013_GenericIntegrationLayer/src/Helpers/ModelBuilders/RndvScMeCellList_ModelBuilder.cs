/*
 * Configures RndvScMeCellList for the OData model with a key, entity set, hidden members and
 * renamed members. Through BuildRelatedEntities it also runs the RndvScMeCellListOutput builder
 * against the same ODataModelBuilder, so both sets end up in one model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMeCellList_ModelBuilder : ModelBuilderBase<RndvScMeCellList>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellList> typeConfig)
        {
            // Unlike the cell builders, this key ends with INDEX_X and INDEX_Y instead of CELL, so
            // each list position is its own entity.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.INDEX_X);
            typeConfig.HasKey(x => x.INDEX_Y);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeCellList> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellList>(nameof(RndvScMeCellList));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMeCellList> typeConfig)
        {
            // SELECTED is hidden so that SELECTED_STR can take the name "SELECTED".
            typeConfig.Ignore(x => x.SELECTED);
            typeConfig.Property(x => x.SELECTED_STR).Name = nameof(RndvScMeCellList.SELECTED);

            // The same swap applies here: VALUE_S_MAIN is exposed as "VALUE_S" once VALUE_S is
            // ignored, and VALUE_S_COMPUTED appears as VALUE_S_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = nameof(RndvScMeCellList.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            typeConfig.Ignore(x => x.RndvScMeCellListLang);
        }

        protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            // A fresh output builder is created and handed this same builder, so its entity set is
            // added to the model being built here rather than to a separate one.
            new RndvScMeCellListOutput_ModelBuilder().BuildModel(builder);
        }
    }
}
