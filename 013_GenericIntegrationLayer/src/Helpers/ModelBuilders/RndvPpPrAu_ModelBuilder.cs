/*
 * Configures how RndvPpPrAu rows appear in an OData model by overriding three hooks of
 * ModelBuilderBase. One hook declares a twelve-part composite key, one registers the entity set
 * under the name clients address, and one hides internal members and moves renamed value
 * properties into place. RndvPpPr_ModelBuilder runs this builder from its own related-entity step,
 * so both types share one model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPpPrAu_ModelBuilder : ModelBuilderBase<RndvPpPrAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPpPrAu> typeConfig)
        {
            // Each HasKey call adds one more property to the key rather than replacing it, so all
            // twelve together form the composite key. If one is dropped, two rows that differ only
            // in that column would share a key.
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvPpPrAu> RegisterEntitySet(
            ODataModelBuilder builder)
        {
            // The string passed here is the entity set name that clients use in request URLs.
            return builder.EntitySet<RndvPpPrAu>("RndvPpPrAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPpPrAu> typeConfig)
        {
            // VALUE is removed first so its name is free; VALUE_MAIN is then published as VALUE
            // and VALUE_COMPUTED as VALUE_TRANSLATED, so clients see those names instead of the
            // CLR ones.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";


            // These members are left out of the model entirely, so they can't be selected,
            // filtered or returned.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.RndvPr);
            typeConfig.Ignore(x => x.RndvPpPrAuLang);
        }
    }
}
