/*
 * Describes RndvFr, the top of a chain: its BuildRelatedEntities registers RndvFrAu and RndvFrIp
 * on the same ODataModelBuilder, and RndvFrIp in turn registers RndvFrIpAu. Its key of FR,
 * FR_VERSION and CONTEXT is extended by RndvFrIp with IP and SEQ. Most of the remaining code
 * replaces raw properties with string or translated forms under the original names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFr_ModelBuilder : ModelBuilderBase<RndvFr>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFr> typeConfig)
        {
            // The three HasKey calls build a composite key; a row is identified only by all three
            // values together.
            typeConfig.HasKey(x => x.FR);
            typeConfig.HasKey(x => x.FR_VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
        }

        protected override EntitySetConfiguration<RndvFr> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFr>("RndvFr");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFr> typeConfig)
        {
            // Seven flags follow the ignore-then-rename pattern (ALLOW_MODIFY, ACTIVE, INHERIT_AU,
            // AR, LOG_HS, ALLOW_ANY_IP and, further down, TRANSFERRED); the Ignore must precede
            // the rename so each name appears once.
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";
            // DESCRIPTION is swapped for DESCRIPTION_MAIN, with DESCRIPTION_COMPUTED as
            // DESCRIPTION_TRANSLATED, while SHORT_DESC is dropped with no replacement.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
            // These navigation properties are ignored, so the related entities cannot be reached
            // through this type in the model.
            typeConfig.Ignore(x => x.RndvSp);
            typeConfig.Ignore(x => x.RndvStype);
            typeConfig.Ignore(x => x.RndvFrAc);
            typeConfig.Ignore(x => x.RndvFrLang);
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvEn);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // RndvFrAu is registered before RndvFrIp; each adds its own entity set to the shared
            // builder.
            new RndvFrAu_ModelBuilder().BuildModel(builder);
            new RndvFrIp_ModelBuilder().BuildModel(builder);
        }
    }
}
