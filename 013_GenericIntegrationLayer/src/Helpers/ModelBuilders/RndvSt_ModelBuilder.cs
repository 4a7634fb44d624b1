/*
 * Shapes how the RndvSt entity appears in an OData model by overriding hooks of
 * ModelBuilderBase<RndvSt>. The set is named "RndvSt" and keyed on ST together with VERSION.
 * Several members are hidden and replaced by string or split counterparts published under the
 * original names, while navigation and bookkeeping members stay out of the model. Seven further
 * builders add their entities to the same ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSt_ModelBuilder : ModelBuilderBase<RndvSt>
    {
        protected override EntitySetConfiguration<RndvSt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSt>("RndvSt");
        }

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSt> typeConfig)
        {
            // Each HasKey call adds a key property instead of replacing the previous one, so the
            // key is composite: a record is addressed by both its ST and its VERSION value.
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSt> typeConfig)
        {
            // Ignoring the raw member first frees its name so the _STR variant can be published
            // under it; otherwise the model would hold two properties with one name. Clients
            // therefore read IS_TEMPLATE as the string value.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = nameof(RndvSt.IS_TEMPLATE);

            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = nameof(RndvSt.FREQ_TP);

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = nameof(RndvSt.INVERT_FREQ);

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = nameof(RndvSt.INHERIT_AU);

            typeConfig.Ignore(x => x.ALLOW_ANY_PP);
            typeConfig.Property(x => x.ALLOW_ANY_PP_STR).Name = nameof(RndvSt.ALLOW_ANY_PP);

            typeConfig.Ignore(x => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = nameof(RndvSt.ALLOW_ANY_IP);

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvSt.LOG_HS);

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RndvSt.ALLOW_MODIFY);

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RndvSt.ACTIVE);

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = nameof(RndvSt.AR);

            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = nameof(RndvSt.TRANSFERRED);

            typeConfig.Ignore(x => x.DESCRIPTION);
            // DESCRIPTION is split in two: the _MAIN value takes the original name, and the
            // _COMPUTED value is published under the literal name DESCRIPTION_TRANSLATED.
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RndvSt.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = nameof(RndvSt.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            // Related Entities
            typeConfig.Ignore(x => x.RndvContext);
            // Navigation members are kept out of this entity type, so clients cannot follow them
            // as links from RndvSt.
            typeConfig.Ignore(x => x.RndvStAc);
            typeConfig.Ignore(x => x.RndvRtStAu);
            typeConfig.Ignore(x => x.RndvPtCellSt);
            typeConfig.Ignore(x => x.RndvStLang);
            typeConfig.Ignore(x => x.RndvScs);

            // Extra Properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder runs BuildModel against this same builder instance, so its
            // entity set lands in the shared model beside RndvSt.
            new RndvStAu_ModelBuilder().BuildModel(builder);

            new RndvStDc_ModelBuilder().BuildModel(builder);

            new RndvStIp_ModelBuilder().BuildModel(builder);

            new RndvStLo_ModelBuilder().BuildModel(builder);

            new RndvStPp_ModelBuilder().BuildModel(builder);

            new RndvStPrFreq_ModelBuilder().BuildModel(builder);

            new RndvStSt_ModelBuilder().BuildModel(builder);
        }
    }
}
