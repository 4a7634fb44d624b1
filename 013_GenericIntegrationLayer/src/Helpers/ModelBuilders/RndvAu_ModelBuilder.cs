/*
 * Describes how the RndvAu entity appears in an OData model. It defines a composite key and names
 * the entity set. It swaps several raw properties for companion properties published under the
 * original names, and hides navigation and bookkeeping members. It also adds the models of two
 * related entities to the same ODataModelBuilder. The three overrides plug into
 * ModelBuilderBase<RndvAu>, and BuildRelatedEntities reuses the public BuildModel entry point of
 * the sibling builders so that all entity sets land in one shared builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvAu_ModelBuilder : ModelBuilderBase<RndvAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvAu> typeConfig)
        {
            // Each HasKey call adds a property to the key rather than replacing the previous one,
            // so AU and VERSION together form a composite key. An entity is then addressed by both
            // values, and removing either line changes how clients must address entities.
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string is the entity set name that clients use in request URLs. It is written
            // literally rather than taken from nameof, so renaming the class leaves the endpoint
            // name unchanged.
            return builder.EntitySet<RndvAu>("RndvAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvAu> typeConfig)
        {
            // Each pair below hides a raw property and renames its _STR companion to the raw
            // property's name, so clients see the original name carrying the companion's value.
            // The Ignore is needed because one EDM type cannot hold two properties with the same
            // name. Without it, the raw property and the renamed companion would both claim that
            // name.
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = $"{nameof(RndvAu.INHERIT_AU)}";
            typeConfig.Ignore(x => x.VALUE_LIST_TP);
            typeConfig.Property(x => x.VALUE_LIST_TP_STR).Name = $"{nameof(RndvAu.VALUE_LIST_TP)}";
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = $"{nameof(RndvAu.DSP_TP)}";
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = $"{nameof(RndvAu.IS_PROTECTED)}";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = $"{nameof(RndvAu.LOG_HS)}";
            typeConfig.Ignore(x => x.NEW_VAL_ALLOWED);
            typeConfig.Property(x => x.NEW_VAL_ALLOWED_STR).Name = $"{nameof(RndvAu.NEW_VAL_ALLOWED)}";
            typeConfig.Ignore(x => x.SINGLE_VALUED);
            typeConfig.Property(x => x.SINGLE_VALUED_STR).Name = $"{nameof(RndvAu.SINGLE_VALUED)}";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = $"{nameof(RndvAu.ALLOW_MODIFY)}";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = $"{nameof(RndvAu.ACTIVE)}";
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = $"{nameof(RndvAu.COMMENT_REQUIRED)}";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = $"{nameof(RndvAu.TRANSFERRED)}";
            // The text fields follow a three-way pattern: the raw property is hidden, the _MAIN
            // property takes the plain name, and the _COMPUTED property gets a suffix. For
            // example, DESCRIPTION is exposed as DESCRIPTION and DESCRIPTION_TRANSLATED, and
            // DEFAULT_VALUE and SHORT_DESC are exposed the same way.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = $"{nameof(RndvAu.DESCRIPTION)}";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = $"{nameof(RndvAu.DESCRIPTION)}_TRANSLATED";
            typeConfig.Ignore(x => x.DEFAULT_VALUE);
            typeConfig.Property(x => x.DEFAULT_VALUE_MAIN).Name = $"{nameof(RndvAu.DEFAULT_VALUE)}";
            typeConfig.Property(x => x.DEFAULT_VALUE_COMPUTED).Name = $"{nameof(RndvAu.DEFAULT_VALUE)}_TRANSLATED";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = $"{nameof(RndvAu.SHORT_DESC)}";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = $"{nameof(RndvAu.SHORT_DESC)}_TRANSLATED";

            // Every navigation property listed here is hidden, so the published RndvAu type
            // carries none of these links. RndvAuSql is still published as its own entity set
            // through BuildRelatedEntities, only not as a navigation from RndvAu.
            typeConfig.Ignore(x => x.RndvAuLang);
            typeConfig.Ignore(x => x.RndvAuSql);
            typeConfig.Ignore(x => x.RndvBomExplosionAu);
            typeConfig.Ignore(x => x.RndvBomItemAu);
            typeConfig.Ignore(x => x.RndvCompAu);
            typeConfig.Ignore(x => x.RndvCsAu);
            typeConfig.Ignore(x => x.RndvCyAu);
            typeConfig.Ignore(x => x.RndvDcAu);
            typeConfig.Ignore(x => x.RndvEnAu);
            typeConfig.Ignore(x => x.RndvEnIcAu);
            typeConfig.Ignore(x => x.RndvEnIiCompAu);
            typeConfig.Ignore(x => x.RndvEnIiPsAu);
            typeConfig.Ignore(x => x.RndvEqAu);
            typeConfig.Ignore(x => x.RndvEtAu);
            typeConfig.Ignore(x => x.RndvFrAu);
            typeConfig.Ignore(x => x.RndvFrIpAu);
            typeConfig.Ignore(x => x.RndvIeAu);
            typeConfig.Ignore(x => x.RndvIpAu);
            typeConfig.Ignore(x => x.RndvIpIeAu);
            typeConfig.Ignore(x => x.RndvIpIePsAu);
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvLcAu);
            typeConfig.Ignore(x => x.RndvLoAu);
            typeConfig.Ignore(x => x.RndvMaterialAu);
            typeConfig.Ignore(x => x.RndvMtAu);
            typeConfig.Ignore(x => x.RndvPlAu);
            typeConfig.Ignore(x => x.RndvPlIcAu);
            typeConfig.Ignore(x => x.RndvPltAu);
            typeConfig.Ignore(x => x.RndvPltIpAu);
            typeConfig.Ignore(x => x.RndvPpAu);
            typeConfig.Ignore(x => x.RndvPpPrAu);
            typeConfig.Ignore(x => x.RndvPrAu);
            typeConfig.Ignore(x => x.RndvPrMtAu);
            typeConfig.Ignore(x => x.RndvPtAu);
            typeConfig.Ignore(x => x.RndvPtCellStAu);
            typeConfig.Ignore(x => x.RndvPtIpAu);
            typeConfig.Ignore(x => x.RndvRpAu);
            typeConfig.Ignore(x => x.RndvRqAu);
            typeConfig.Ignore(x => x.RndvRqIcAu);
            typeConfig.Ignore(x => x.RndvRtAu);
            typeConfig.Ignore(x => x.RndvRtIpAu);
            typeConfig.Ignore(x => x.RndvRtRtAu);
            typeConfig.Ignore(x => x.RndvRtStAu);
            typeConfig.Ignore(x => x.RndvSchAu);
            typeConfig.Ignore(x => x.RndvSchtAu);
            typeConfig.Ignore(x => x.RndvScIcAu);
            typeConfig.Ignore(x => x.RndvScMeAu);
            typeConfig.Ignore(x => x.RndvScPaAu);
            typeConfig.Ignore(x => x.RndvScPgAu);
            typeConfig.Ignore(x => x.RndvSdAu);
            typeConfig.Ignore(x => x.RndvSdIcAu);
            typeConfig.Ignore(x => x.RndvSpAu);
            typeConfig.Ignore(x => x.RndvSpIcAu);
            typeConfig.Ignore(x => x.RndvSpIiCompAu);
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvStAu);
            typeConfig.Ignore(x => x.RndvStIpAu);
            typeConfig.Ignore(x => x.RndvStPpAu);
            typeConfig.Ignore(x => x.RndvUpAu);
            typeConfig.Ignore(x => x.RndvUsAu);
            typeConfig.Ignore(x => x.RndvWfAu);
            typeConfig.Ignore(x => x.RndvWfIcAu);
            typeConfig.Ignore(x => x.RndvWfTpAu);
            typeConfig.Ignore(x => x.RndvWfTpIpAu);
            typeConfig.Ignore(x => x.RndvWpAu);
            typeConfig.Ignore(x => x.RndvWsAu);
            typeConfig.Ignore(x => x.RndvWsIcAu);
            typeConfig.Ignore(x => x.RndvWtAu);
            typeConfig.Ignore(x => x.RndvWtIpAu);
            // These members are left out of the published type, so they do not appear in responses
            // or in the model's metadata.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both related builders write into the builder instance passed in here, so their
            // entity sets end up in the same model as RndvAu.
            new RndvAuList_ModelBuilder().BuildModel(builder);
            new RndvAuSql_ModelBuilder().BuildModel(builder);
        }
    }
}
