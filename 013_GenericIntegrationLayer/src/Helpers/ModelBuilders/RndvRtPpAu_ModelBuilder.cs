/*
 * Configures how RndvRtPpAu appears in an OData model. It has a twelve-part composite key and an
 * entity set named after the type, and VALUE_MAIN is exposed in place of VALUE.
 * RndvRtPp_ModelBuilder adds this configuration to its own builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRtPpAu_ModelBuilder : ModelBuilderBase<RndvRtPpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRtPpAu> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so all twelve together form the
            // composite key a client must supply to address a single row.
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvRtPpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRtPpAu>(nameof(RndvRtPpAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRtPpAu> typeConfig)
        {
            // VALUE is ignored first so that VALUE_MAIN can take the public name VALUE without two
            // properties sharing that name in the model.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
        }
    }
}
