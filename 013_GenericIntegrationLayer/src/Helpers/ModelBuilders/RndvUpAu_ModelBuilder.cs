/*
 * Configures RndvUpAu for the OData model with a four-part key, an entity set named RndvUpAu, and
 * the rules that hide or rename properties. VALUE is not exposed directly; it appears through its
 * MAIN and COMPUTED variants instead.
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
    public class RndvUpAu_ModelBuilder : ModelBuilderBase<RndvUpAu>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUpAu> typeConfig)
        {
            // The four HasKey calls build one composite key: UP, VERSION, AU and AUSEQ together
            // identify a row. Two rows may therefore share UP and VERSION as long as AU or AUSEQ
            // differs.
            typeConfig.HasKey(x => x.UP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvUpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvUpAu>("RndvUpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUpAu> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            // RndvUp and RndvUpAuLang are not part of this entity's OData shape, so RndvUpAu
            // responses carry no nested data from them.
            typeConfig.Ignore(x => x.RndvUp);
            typeConfig.Ignore(x => x.RndvUpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
