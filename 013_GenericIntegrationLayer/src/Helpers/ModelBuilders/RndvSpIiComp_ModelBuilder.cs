/*
 * Configures how RndvSpIiComp appears in an OData model by overriding the hooks of
 * ModelBuilderBase. It sets a single key and an entity set, and hides or renames properties so
 * that clients see the usual names backed by other properties. It then runs two further builders
 * against the same ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiComp_ModelBuilder : ModelBuilderBase<RndvSpIiComp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiComp> typeConfig)
        {
            // Single-property key: UNIQUE_ID alone identifies each entity in the set.
            typeConfig.HasKey(x => x.UNIQUE_ID);
        }

        protected override EntitySetConfiguration<RndvSpIiComp> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The set name becomes the OData resource segment, so renaming it changes the URL
            // clients call.
            return builder.EntitySet<RndvSpIiComp>("RndvSpIiComp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiComp> typeConfig)
        {
            // Each pair removes a property and gives its _STR counterpart the removed name, so the
            // exposed LOG_HS carries LOG_HS_STR's value; the Ignore must stay, or two properties
            // would share one name.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.SHOW_PERCENT);
            typeConfig.Property(x => x.SHOW_PERCENT_STR).Name = "SHOW_PERCENT";
            typeConfig.Ignore(x => x.CHILD_QTY_RELATIVE);
            typeConfig.Property(x => x.CHILD_QTY_RELATIVE_STR).Name = "CHILD_QTY_RELATIVE";
            typeConfig.Ignore(x => x.SHOW_PERCENT_GROUP);
            typeConfig.Property(x => x.SHOW_PERCENT_GROUP_STR).Name = "SHOW_PERCENT_GROUP";
            typeConfig.Ignore(x => x.SHOW_PERCENT_FUNC);
            typeConfig.Property(x => x.SHOW_PERCENT_FUNC_STR).Name = "SHOW_PERCENT_FUNC";
            typeConfig.Ignore(x => x.QTY_RELATIVE_TO_GROUP);
            typeConfig.Property(x => x.QTY_RELATIVE_TO_GROUP_STR).Name = "QTY_RELATIVE_TO_GROUP";
            typeConfig.Ignore(x => x.QTY_RELATIVE_TO_FUNC);
            typeConfig.Property(x => x.QTY_RELATIVE_TO_FUNC_STR).Name = "QTY_RELATIVE_TO_FUNC";

            // Same swap with two replacements: SHORT_DESC_MAIN takes the name SHORT_DESC and
            // SHORT_DESC_COMPUTED is published as SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // From here on members are only excluded, with nothing renamed in their place, so none
            // of them appears in the model.
            typeConfig.Ignore(x => x.RndvComp);

            typeConfig.Ignore(x => x.RndvFn);

            typeConfig.Ignore(x => x.RndvGr);

            typeConfig.Ignore(x => x.RndvSpIi);

            typeConfig.Ignore(x => x.RndvSyn);

            typeConfig.Ignore(x => x.RndvSpIiCompLang);

            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.ParentEntity);

            typeConfig.Ignore(x => x.TR_SEQ);

            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);

            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);


        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both builders write into the same ODataModelBuilder, adding their entity types and
            // sets alongside this one.
            new RndvSpIiCompAl_ModelBuilder().BuildModel(builder);
            new RndvSpIiCompAu_ModelBuilder().BuildModel(builder);
        }
    }
}
