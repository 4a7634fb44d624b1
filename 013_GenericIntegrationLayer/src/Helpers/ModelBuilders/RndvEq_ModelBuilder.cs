/*
 * Defines how RndvEq appears in an OData model: a composite key, an entity set named RndvEq, and a
 * shape where raw flag and description properties are hidden and their counterparts take the
 * public names. It also passes the same ODataModelBuilder to eight related builders so their
 * entity sets join this model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEq_ModelBuilder : ModelBuilderBase<RndvEq>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEq> typeConfig)
        {
            // Chained HasKey calls add to the key rather than replace it, so an RndvEq is
            // identified by the pair EQ and VERSION; two rows with the same EQ but different
            // VERSION are distinct entities.
            typeConfig.HasKey(x => x.EQ)
            .HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvEq> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEq>("RndvEq");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvEq> typeConfig)
        {
            // Each pair hides the underlying property and gives its _STR counterpart the original
            // name, so OData clients see IS_TEMPLATE_STR under the name IS_TEMPLATE; ignoring
            // first keeps two properties from claiming the same name.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig
                .Property(x => x.IS_TEMPLATE_STR)
                .Name = "IS_TEMPLATE";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig
                .Property(x => x.LOG_HS_STR)
                .Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig
                .Property(x => x.ALLOW_MODIFY_STR)
                .Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig
                .Property(x => x.ACTIVE_STR)
                .Name = "ACTIVE";

            typeConfig.Ignore(x => x.AR);
            typeConfig
                .Property(x => x.AR_STR)
                .Name = "AR";

            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig
                .Property(x => x.TRANSFERRED_STR)
                .Name = "TRANSFERRED";

            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig
                .Property(x => x.SHORT_DESC_MAIN)
                .Name = "SHORT_DESC";

            // SHORT_DESC_COMPUTED is renamed without hiding anything, so clients see both
            // SHORT_DESC (from SHORT_DESC_MAIN) and SHORT_DESC_TRANSLATED.
            typeConfig
                .Property(x => x.SHORT_DESC_COMPUTED)
                .Name = "SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig
                .Property(x => x.DESCRIPTION_MAIN)
                .Name = "DESCRIPTION";

            typeConfig
                .Property(x => x.DESCRIPTION_COMPUTED)
                .Name = "DESCRIPTION_TRANSLATED";

            // These members are left out of the published entity type altogether, so they cannot
            // be selected, filtered or expanded through this set.
            typeConfig.Ignore(x => x.RndvEqAc);
            typeConfig.Ignore(x => x.RndvEqEqChild);
            typeConfig.Ignore(x => x.RndvEqEqTp);
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvEqLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each builder registers into the same builder instance, so its entity set ends up in
            // the same model as RndvEq.
            new RndvEqAu_ModelBuilder().BuildModel(builder);
            new RndvEqCat_ModelBuilder().BuildModel(builder);
            new RndvEqCt_ModelBuilder().BuildModel(builder);
            new RndvEqDc_ModelBuilder().BuildModel(builder);
            new RndvEqDetails_ModelBuilder().BuildModel(builder);
            new RndvEqEq_ModelBuilder().BuildModel(builder);
            new RndvEqInt_ModelBuilder().BuildModel(builder);
            new RndvEqMr_ModelBuilder().BuildModel(builder);
        }
    }
}
