/*
 * Configures how the RndvWsIc entity appears in an OData model: a three-part key, an entity set
 * named RndvWsIc, and a set of properties in which several members are hidden and companion
 * members are exposed under their names. Each method overrides a hook of ModelBuilderBase.
 * BuildRelatedEntities hands the same ODataModelBuilder to the RndvWsIi and RndvWsIcAu builders,
 * so their entity sets are registered in the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsIc_ModelBuilder : ModelBuilderBase<RndvWsIc>
    {
        /// <summary>
        /// Each HasKey call adds one property to the key, so an entity is addressed by the
        /// composite WS, IC, ICNODE; removing a call changes the key clients must supply.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsIc> typeConfig)
        {
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RndvWsIc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsIc>("RndvWsIc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsIc> typeConfig)
        {
            // The original member is ignored first so its name is free, and the companion member
            // is then published under that name: clients see IS_PROTECTED but it is backed by
            // IS_PROTECTED_STR. The same pairing repeats for the next seven members.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            // For these three text members, the ignored name goes to the _MAIN member and a name
            // ending in _TRANSLATED goes to the _COMPUTED member, so one hidden member becomes two
            // exposed ones.
            typeConfig.Ignore(x => x.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = "IC_SHORT_DESC";
            typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = "IC_SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            // The remaining members, including RndvIp, RndvWsIcAc, RndvWs and RndvWsIcLang, are
            // kept out of the EDM, so they are neither queryable nor serialized through this set.
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvWsIcAc);
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.RndvWsIcLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.NodeNumber);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing the same builder puts the related entity sets in this model rather than a
            // separate one.
            new RndvWsIi_ModelBuilder().BuildModel(builder);
            new RndvWsIcAu_ModelBuilder().BuildModel(builder);
        }
    }
}
