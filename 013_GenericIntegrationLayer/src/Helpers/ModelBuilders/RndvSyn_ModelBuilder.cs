/*
 * Configures how the RndvSyn entity appears in an OData model built with ODataModelBuilder: a
 * single key, an entity set named RndvSyn, and rules that hide or rename members. The three
 * overrides plug into ModelBuilderBase<RndvSyn>, and this class only supplies the details for this
 * one entity.
 */
using System.Web;
using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Security;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSyn_ModelBuilder : ModelBuilderBase<RndvSyn>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSyn> typeConfig)
        {
            // SY alone is the key, so OData identifies one RndvSyn by that single value.
            typeConfig.HasKey(x => x.SY);
        }

        protected override EntitySetConfiguration<RndvSyn> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string is the entity set name clients use in the service, and it has to be
            // unique within the shared builder.
            return builder.EntitySet<RndvSyn>("RndvSyn");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSyn> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.ACTIVE);
            // ACTIVE is ignored first, which frees its name so that the string form ACTIVE_STR can
            // be published as ACTIVE without two properties sharing one name. ALLOW_MODIFY,
            // TRANSFERRED and LOG_HS follow the same ignore-then-rename pattern.
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.SHORT_DESC);
            // SHORT_DESC is split into two exposed fields: the MAIN value takes the original name
            // and the COMPUTED value appears as SHORT_DESC_TRANSLATED. DESCRIPTION below follows
            // the same scheme.
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            // These members, including RndvSynLang, RndvCompSyn and RndvRegSyn, are left out of
            // the OData shape entirely.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.RndvSynLang);
            typeConfig.Ignore(x => x.RndvCompSyn);
            typeConfig.Ignore(x => x.RndvRegSyn);
        }
    }
}
