/*
 * Configures RndvRtRtAu for an OData model with a six-part composite key and an entity set named
 * after the type. RndvRtRt_ModelBuilder registers it on the same builder as its related set.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRtRtAu_ModelBuilder : ModelBuilderBase<RndvRtRtAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRtRtAu> typeConfig)
        {
            // RT, VERSION, RT_CHILD and SEQ repeat the RndvRtRt key, and AU and AUSEQ extend it.
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.RT_CHILD);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvRtRtAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRtRtAu>(nameof(RndvRtRtAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRtRtAu> typeConfig)
        {
            // VALUE is hidden so VALUE_MAIN can take its name, and VALUE_COMPUTED is exposed as
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            // The RndvRtRtAuLang property is kept out of the model, along with the members ignored
            // after it.
            typeConfig.Ignore(x => x.RndvRtRtAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
