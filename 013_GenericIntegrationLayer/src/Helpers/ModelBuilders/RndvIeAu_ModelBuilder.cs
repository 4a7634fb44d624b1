/*
 * Publishes RndvIeAu as an OData entity set with a four-part key. The raw VALUE is swapped for its
 * main and computed variants, and several other fields are hidden from clients.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIeAu_ModelBuilder : ModelBuilderBase<RndvIeAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIeAu> typeConfig)
        {

            // Each HasKey call adds one more property to the key, so the set is keyed on the
            // combination of VERSION, IE, AU and AUSEQ. A key lookup must supply all four values.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.AU);

            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvIeAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIeAu>("RndvIeAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIeAu> typeConfig)
        {
            //Ignore not needed properties
            typeConfig.Ignore(x => x.VALUE);
            // With VALUE ignored, VALUE_MAIN takes the name VALUE and VALUE_COMPUTED is exposed as
            // VALUE_TRANSLATED.
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";


            //Ignore navigation properties
            typeConfig.Ignore(x => x.RndvIe);
            typeConfig.Ignore(x => x.RndvIeAuLang);
            // EnableHistory and the sequence and WHAT fields below are also left out of the
            // published type.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);



        }
    }
}
