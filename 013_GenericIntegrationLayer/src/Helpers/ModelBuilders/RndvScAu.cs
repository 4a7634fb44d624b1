/*
 * Holds two OData model builders: one for RndvScAu and one for its per-language child
 * RndvScAuLang. Building RndvScAu also builds RndvScAuLang on the same ODataModelBuilder. RndvScAu
 * exposes VALUE as a main value and a translated value, and leaves history fields out of the
 * model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Web;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScAuLang_ModelBuilder : ModelBuilderBase<RndvScAuLang>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScAuLang> typeConfig)
        {
            // The composite key (SC, AUSEQ, LANG_ID) means each SC/AUSEQ pair can hold one row per
            // language.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.AUSEQ);
            typeConfig.HasKey(x => x.LANG_ID);
        }

        protected override EntitySetConfiguration<RndvScAuLang> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScAuLang>("RndvScAuLang");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScAuLang> typeConfig)
        {
            // With the parent link hidden, each language row is served flat.
            typeConfig.Ignore(x => x.ParentEntity);

            typeConfig.Ignore(x => x.LanguageId);
            typeConfig.Ignore(x => x.LanguageValue);
        }
    }


    public class RndvScAu_ModelBuilder : ModelBuilderBase<RndvScAu>
    {
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // This call registers the language set alongside RndvScAu.
            new RndvScAuLang_ModelBuilder().BuildModel(builder);
        }

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScAu> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.AUSEQ);

            // These ignores run inside the key hook rather than IgnoreProperties, but they still
            // take these members out of the model.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }

        protected override EntitySetConfiguration<RndvScAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScAu>("RndvScAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScAu> typeConfig)
        {
            // VALUE is split the same way as DESCRIPTION on RndvRt: VALUE_MAIN is exposed as
            // VALUE, and VALUE_COMPUTED as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.EnableHistory);
        }
    }
}
