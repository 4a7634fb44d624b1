/*
 * Describes RndvUnitLang for the OData model with a two-part key, an entity set of the same name,
 * and a list of members kept out of the model. RndvUnit_ModelBuilder builds it into the same
 * builder as a related entity of RndvUnit.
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
    public class RndvUnitLang_ModelBuilder : ModelBuilderBase<RndvUnitLang>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUnitLang> typeConfig)
        {
            // The two HasKey calls add to one composite key, so a row is identified by UNIT_ID and
            // LANG_ID together and not by either one alone.
            typeConfig.HasKey(x => x.UNIT_ID);
            typeConfig.HasKey(x => x.LANG_ID);
        }

        protected override EntitySetConfiguration<RndvUnitLang> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvUnitLang>("RndvUnitLang");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUnitLang> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.ParentEntity);
            typeConfig.Ignore(x => x.LanguageId);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
        }
    }
}
