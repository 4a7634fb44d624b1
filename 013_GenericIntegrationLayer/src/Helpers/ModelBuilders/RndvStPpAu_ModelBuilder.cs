/*
 * Configures RndvStPpAu for the OData model with the widest key of these builders, twelve
 * properties, plus the same VALUE renaming and ignore list as the other Au builders.
 */
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStPpAu_ModelBuilder : ModelBuilderBase<RndvStPpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStPpAu> typeConfig)
        {
            // The twelve HasKey calls form one composite key, so every read or update by key must
            // supply all of them, from ST through AUSEQ, including each CONTEXT_KEY value.
            typeConfig.HasKey(x => x.ST);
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

        protected override EntitySetConfiguration<RndvStPpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStPpAu>("RndvStPpAu");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStPpAu> typeConfig)
        {

            // VALUE is hidden and VALUE_MAIN takes its name, while VALUE_COMPUTED is published as
            // VALUE_TRANSLATED, so clients see two value properties.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
         
            typeConfig.Ignore(x => x.RndvStPpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }


    }
}
