/*
 * Describes RndvIe to the OData EDM model through the ModelBuilderBase hooks: a composite key, the
 * "RndvIe" entity set, and a property map. In the map, raw flag, type and pointer columns are
 * hidden and their string forms are published under the original names. Translatable text gets
 * both a main and a translated column. It hides the collections and the history fields. It also
 * runs the builders for the related RndvIe* types against the same ODataModelBuilder, so those
 * types join this model.
 */
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using Microsoft.OData.Edm;
using RnD.Common;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIe_ModelBuilder : ModelBuilderBase<RndvIe>
    {

        /// <summary>
        /// Each HasKey call adds a key property, giving a two-part key of VERSION and IE, the same
        /// key the RndvIeSql builder declares.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIe> typeConfig)
        {
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
        }

        /// <summary>
        /// The returned set configuration goes back to the base class, and "RndvIe" is the entity
        /// set name clients query.
        /// </summary>
        protected override EntitySetConfiguration<RndvIe> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIe>("RndvIe");
        }

        /// <summary>
        /// Each Ignore/Property pair hides a raw member and renames its _STR twin to the raw name.
        /// For example, IS_TEMPLATE is dropped and IS_TEMPLATE_STR appears in the model as
        /// "IS_TEMPLATE". Ignoring first leaves that EDM name free for the replacement, so keep
        /// each pair together when adding columns.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIe> typeConfig)
        {
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.DATA_TP);
            typeConfig.Property(x => x.DATA_TP_STR).Name = "DATA_TP";
            typeConfig.Ignore(x => x.DEF_VAL_TP);
            typeConfig.Property(x => x.DEF_VAL_TP_STR).Name = "DEF_VAL_TP";
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP";
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE);
            typeConfig.Property(x => x.LOOK_UP_PTR_IE_STR).Name = "LOOK_UP_PTR_IE";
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
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            // Translatable text follows a three-step pattern. IEVALUE is hidden, IEVALUE_MAIN
            // takes the name "IEVALUE", and IEVALUE_COMPUTED becomes "IEVALUE" + "_TRANSLATED",
            // which is "IEVALUE_TRANSLATED". DSP_TITLE and SHORT_DESC below repeat it.
            typeConfig.Ignore(x => x.IEVALUE);
            typeConfig.Property(x => x.IEVALUE_MAIN).Name = "IEVALUE";
            typeConfig.Property(x => x.IEVALUE_COMPUTED).Name = "IEVALUE" + "_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE" + "_TRANSLATED";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC" + "_TRANSLATED";
            // These Rndv* collection and navigation members are left out of the EDM model, so this
            // entity set does not expose them.
            typeConfig.Ignore(x => x.RndvContactIi);
            typeConfig.Ignore(x => x.RndvEnIi);
            typeConfig.Ignore(x => x.RndvIeAc);
            typeConfig.Ignore(x => x.RndvIeLang);
            typeConfig.Ignore(x => x.RndvPlIi);
            typeConfig.Ignore(x => x.RndvRqIi);
            typeConfig.Ignore(x => x.RndvSchEvIi);
            typeConfig.Ignore(x => x.RndvScIi);
            typeConfig.Ignore(x => x.RndvWsIi);
            // The history and event members are excluded here, as they are in the RndvIeSql and
            // RndvIpAu builders.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        /// <summary>
        /// Seven related builders each call BuildModel on the same builder instance, so their
        /// entity types and sets register in this one model.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvIeAu_ModelBuilder().BuildModel(builder);
            new RndvIeList_ModelBuilder().BuildModel(builder);
            new RndvIeLy_ModelBuilder().BuildModel(builder);
            new RndvIePp_ModelBuilder().BuildModel(builder);
            new RndvIeReference_ModelBuilder().BuildModel(builder);
            new RndvIeSql_ModelBuilder().BuildModel(builder);
            new RndvIeSpin_ModelBuilder().BuildModel(builder);
        }
    }
}
