/*
 * Describes the RndvRqPp entity to an OData model, exposed as the RndvRqPp entity set. It has an
 * eight-part key and a property layout in which several fields are hidden and other properties are
 * given their names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqPp_ModelBuilder : ModelBuilderBase<RndvRqPp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqPp> typeConfig)
        {
            // The composite key is RQ, PP, CONTEXT and the five CONTEXT_KEY columns, with each
            // HasKey call adding one property.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
        }

        protected override EntitySetConfiguration<RndvRqPp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqPp>("RndvRqPp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqPp> typeConfig)
        {
            // Each pair hides one property and gives its _STR counterpart that property's name, so
            // clients see FREQ_TP but get FREQ_TP_STR's value. The Ignore comes first so that no
            // two properties carry the same name.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";

            typeConfig.Ignore(x => x.PP_SHORT_DESC);
            // PP_SHORT_DESC_MAIN takes the hidden PP_SHORT_DESC name, and PP_SHORT_DESC_COMPUTED
            // appears as PP_SHORT_DESC_TRANSLATED, while RndvRqPpLang stays out of the model.
            typeConfig.Property(x => x.PP_SHORT_DESC_MAIN).Name = "PP_SHORT_DESC";
            typeConfig.Property(x => x.PP_SHORT_DESC_COMPUTED).Name = "PP_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.RndvRqPpLang);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
