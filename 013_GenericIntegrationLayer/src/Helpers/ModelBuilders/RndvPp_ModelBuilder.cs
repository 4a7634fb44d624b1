/*
 * Describes the RndvPp entity for an OData model. It declares a composite key and names the entity
 * set. It hides raw and navigation properties and publishes string and language-specific variants
 * under the original column names. It also adds builders for related entity types to the same
 * model builder. These overrides are hooks of ModelBuilderBase, and that class decides the order
 * in which they run.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common;
using RnD.Common.Attributes;
using RnD.Common.Enums;
using RnD.Model.EF;
using RnD.Security;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPp_ModelBuilder : ModelBuilderBase<RndvPp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPp> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so these eight properties
            // together form one composite key. A client must supply every part to address a single
            // RndvPp, and removing a line changes what identifies an entity.
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
        }

        protected override EntitySetConfiguration<RndvPp> RegisterEntitySet(ODataModelBuilder builder)
        {
            // This string is the entity set name that clients use as the URL segment, as in
            // RndvPp(PP=...,VERSION=...).
            return builder.EntitySet<RndvPp>("RndvPp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPp> typeConfig)
        {
            // Each typed column is hidden, and its _STR counterpart takes the freed original name,
            // so clients read values such as IS_TEMPLATE as strings. Keep each Ignore paired with
            // its rename.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.CONFIRM_ASSIGN);
            typeConfig.Property(x => x.CONFIRM_ASSIGN_STR).Name = "CONFIRM_ASSIGN";
            typeConfig.Ignore(x => x.ALLOW_ANY_PR);
            typeConfig.Property(x => x.ALLOW_ANY_PR_STR).Name = "ALLOW_ANY_PR";
            typeConfig.Ignore(x => x.NEVER_CREATE_METHODS);
            typeConfig.Property(x => x.NEVER_CREATE_METHODS_STR).Name = "NEVER_CREATE_METHODS";
            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
            // DESCRIPTION_MAIN takes the hidden DESCRIPTION name, DESCRIPTION_COMPUTED appears as
            // DESCRIPTION_TRANSLATED, and SHORT_DESC follows the same pattern.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            // These members are dropped with no replacement, so they never appear in metadata or
            // payloads.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // Navigation properties
            typeConfig.Ignore(x => x.RndvContext);
            // RndvPp is served without links to, or expansion of, these related types.
            typeConfig.Ignore(x => x.RndvStPpAu);
            typeConfig.Ignore(x => x.RndvPpAc);
            typeConfig.Ignore(x => x.RndvScPg);
            typeConfig.Ignore(x => x.RndvPtCellPp);
            typeConfig.Ignore(x => x.RndvStPp);
            typeConfig.Ignore(x => x.RndvPpLang);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each builder writes into the same ODataModelBuilder, so its entity set joins this
            // one model. This list sets which Pp-related sets exist alongside RndvPp.
            new RndvPpAu_ModelBuilder().BuildModel(builder);
            new RndvPpPr_ModelBuilder().BuildModel(builder);
            new RndvPpSpa_ModelBuilder().BuildModel(builder);
            new RndvPpSpb_ModelBuilder().BuildModel(builder);
            new RndvPpSpc_ModelBuilder().BuildModel(builder);
        }
    }
}
