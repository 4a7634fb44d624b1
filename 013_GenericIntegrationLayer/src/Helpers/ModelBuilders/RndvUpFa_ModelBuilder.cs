/*
 * Maps RndvUpFa into the OData model with five key parts, an entity set of the same name, and its
 * member rules. FA is replaced by its string form under the same name, and bookkeeping members
 * such as TR_SEQ and EV_SEQ are hidden.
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
    public class RndvUpFa_ModelBuilder : ModelBuilderBase<RndvUpFa>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUpFa> typeConfig)
        {
            // UP, VERSION, APPLIC, FEATURE and TOPIC together form one composite key, so a row
            // that differs in any one of them is a separate entity.
            typeConfig.HasKey(x => x.UP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.APPLIC);
            typeConfig.HasKey(x => x.FEATURE);
            typeConfig.HasKey(x => x.TOPIC);
        }

        protected override EntitySetConfiguration<RndvUpFa> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvUpFa>("RndvUpFa");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUpFa> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.FA);
            // FA is ignored just above, so FA_STR can take the name FA without a clash.
            typeConfig.Property(x => x.FA_STR).Name = "FA";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
