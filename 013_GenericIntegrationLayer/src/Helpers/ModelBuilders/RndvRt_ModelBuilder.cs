/*
 * Builds the OData model entry for RndvRt, which is keyed by RT and VERSION. Many properties are
 * swapped for string companions that take the original property names. DESCRIPTION and SHORT_DESC
 * are each replaced by a main value and a translated value. Navigation collections and history
 * fields are kept out. BuildRelatedEntities then runs seven child builders on the same
 * ODataModelBuilder, so one call on this builder registers the whole RndvRt family of entity sets.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRt_ModelBuilder : ModelBuilderBase<RndvRt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRt> typeConfig)
        {
            // These two HasKey calls together make the composite key (RT, VERSION).
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvRt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRt>("RndvRt");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRt> typeConfig)
        {
            // This follows the same swap as the rest of the method: hide the raw member, then
            // expose its string form under the raw member's name. So IS_TEMPLATE reaches clients
            // as the value of IS_TEMPLATE_STR.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";

            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";

            typeConfig.Ignore(x => x.HAS_FORMULAWORKBENCH);
            typeConfig.Property(x => x.HAS_FORMULAWORKBENCH_STR).Name = "HAS_FORMULAWORKBENCH";

            typeConfig.Ignore(x => x.ADD_STPP);
            typeConfig.Property(x => x.ADD_STPP_STR).Name = "ADD_STPP";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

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

            // The single DESCRIPTION member becomes two fields. DESCRIPTION_MAIN takes the name
            // DESCRIPTION, and DESCRIPTION_COMPUTED is exposed as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            //Not mapped Properties
            typeConfig.Ignore(x => x.RndvContext);
            // These navigations are ignored, so clients never reach children through RndvRt
            // itself. The related types that are published get their own entity sets from
            // BuildRelatedEntities.
            typeConfig.Ignore(x => x.RndvFtFavorite);
            typeConfig.Ignore(x => x.RndvFtLy);
            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.RndvRtAc);
            typeConfig.Ignore(x => x.RndvRtStAu);
            typeConfig.Ignore(x => x.RndvRtLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Every child builder is given the same builder, so all their sets land in one model
            // next to RndvRt.
            new RndvRtAu_ModelBuilder().BuildModel(builder);
            new RndvRtCl_ModelBuilder().BuildModel(builder);
            new RndvRtIp_ModelBuilder().BuildModel(builder);
            new RndvRtLo_ModelBuilder().BuildModel(builder);
            new RndvRtPp_ModelBuilder().BuildModel(builder);
            new RndvRtRt_ModelBuilder().BuildModel(builder);
            // RndvRtSt also builds RndvRtStAu, so that set is registered here as well, even though
            // the RndvRtStAu navigation above is ignored.
            new RndvRtSt_ModelBuilder().BuildModel(builder); 
        }
    }
}
