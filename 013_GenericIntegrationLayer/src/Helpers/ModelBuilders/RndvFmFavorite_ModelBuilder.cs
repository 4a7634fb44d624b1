/*
 * Publishes RndvFmFavorite as an OData entity set keyed on RQ and UNIQUE_ID. AS_GAUGER,
 * IS_ALWAYS_SELECTED and LOG_HS are hidden and replaced by their _STR counterparts under the
 * original names, and RndvRq and the history fields are left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmFavorite_ModelBuilder : ModelBuilderBase<RndvFmFavorite>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmFavorite> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.UNIQUE_ID);
        }

        protected override EntitySetConfiguration<RndvFmFavorite> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmFavorite>("RndvFmFavorite");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmFavorite> typeConfig)
        {
            // Ignoring the raw property before renaming its _STR twin keeps one property per name;
            // a client filtering on AS_GAUGER therefore works against AS_GAUGER_STR, not the
            // underlying member.
            typeConfig.Ignore(x => x.AS_GAUGER);
            typeConfig
                .Property(x => x.AS_GAUGER_STR)
                .Name = "AS_GAUGER";

            typeConfig.Ignore(x => x.IS_ALWAYS_SELECTED);
            typeConfig
                .Property(x => x.IS_ALWAYS_SELECTED_STR)
                .Name = "IS_ALWAYS_SELECTED";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig
                .Property(x => x.LOG_HS_STR)
                .Name = "LOG_HS";

            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
