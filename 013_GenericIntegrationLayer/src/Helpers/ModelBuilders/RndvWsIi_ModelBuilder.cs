/*
 * Exposes RndvWsIi in an OData model with a five-part composite key, an entity set of the same
 * name, and a related builder whose entity joins the same model. Several flag-like properties are
 * hidden so their string counterparts can take their names. Three text fields are published both
 * as a main value and as a translated value.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsIi_ModelBuilder : ModelBuilderBase<RndvWsIi>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsIi> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so a row is identified only by
            // all five values together.
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvWsIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            // Clients use this entity set name in their requests, so renaming it changes what they
            // must ask for.
            return builder.EntitySet<RndvWsIi>("RndvWsIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsIi> typeConfig)
        {
            // The original is dropped and its _STR counterpart takes the freed name, so clients
            // see a single IS_PROTECTED holding the string form; the next eight pairs work the
            // same way.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            // Here one original becomes two properties: the _MAIN value keeps the name and the
            // _COMPUTED value gets a _TRANSLATED suffix, giving II_SHORT_DESC and
            // II_SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.IIVALUE);
            typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
            typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // These remaining properties are left out of the model with nothing exposed in their
            // place.
            typeConfig.Ignore(x => x.RndvWsIc);
            typeConfig.Ignore(x => x.RndvWsIiAc);
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.RndvWsIiLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE);
            typeConfig.Ignore(x => x.WHY);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passes this same ODataModelBuilder on, so the related entity set lands in one model
            // alongside RndvWsIi.
            new RndvWsIiSpreadSheet_ModelBuilder().BuildModel(builder);
        }
    }
}
