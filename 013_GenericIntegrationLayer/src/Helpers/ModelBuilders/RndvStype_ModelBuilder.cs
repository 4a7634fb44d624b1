/*
 * Shapes how the RndvStype entity appears in an OData model by overriding hooks of
 * ModelBuilderBase<RndvStype>. It names the set "RndvStype" with the single key STYPE and
 * republishes string and split variants under the original member names. Navigation and
 * bookkeeping members are hidden, and the RndvStypeApproval builder is added to the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStype_ModelBuilder : ModelBuilderBase<RndvStype>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStype> typeConfig)
        {
            // Only one HasKey call is made, so STYPE alone identifies a record, unlike the
            // two-part key used for RndvSt.
            typeConfig.HasKey(x => x.STYPE);
        }

        protected override EntitySetConfiguration<RndvStype> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStype>("RndvStype");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStype> typeConfig)
        {
            // The raw member is hidden before its _STR variant takes its name, so clients read
            // ALLOW_MODIFY and the similar flags below as strings without a name clash.
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvStype.ALLOW_MODIFY);

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvStype.ACTIVE);

            typeConfig.Ignore(x => x.RELEVANT_TO_REG_ROLLUP);
            typeConfig.Property(x => x.RELEVANT_TO_REG_ROLLUP_STR).Name = nameof(RndvStype.RELEVANT_TO_REG_ROLLUP);

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvStype.LOG_HS);

            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = nameof(RndvStype.TRANSFERRED);

            typeConfig.Ignore(x => x.STYPE_VALUE);
            // STYPE_VALUE splits like DESCRIPTION below: STYPE_VALUE_MAIN is published as
            // STYPE_VALUE and STYPE_VALUE_COMPUTED as STYPE_VALUE_TRANSLATED.
            typeConfig.Property(x => x.STYPE_VALUE_MAIN).Name = nameof(RndvStype.STYPE_VALUE);
            typeConfig.Property(x => x.STYPE_VALUE_COMPUTED).Name = "STYPE_VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvStype.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // Related Entities
            typeConfig.Ignore(x => x.RndvStypeLang);
            typeConfig.Ignore(x => x.RndvSp);
            typeConfig.Ignore(x => x.RndvFr);

            // Extra Properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // RndvStypeApproval is built into the same ODataModelBuilder, so its entity set joins
            // this model.
            new RndvStypeApproval_ModelBuilder().BuildModel(builder);
        }
    }
}
