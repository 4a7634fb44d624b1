/*
 * Shapes the OData model for RndvStPp through the ModelBuilderBase hooks: a composite key, an
 * entity set, properties dropped or renamed, and a nested builder for RndvStPpAu. All of these
 * write into the one shared ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStPp_ModelBuilder : ModelBuilderBase<RndvStPp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStPp> typeConfig)
        {
            // Repeated HasKey calls add properties to one composite key, here ten columns from ST
            // to SEQ.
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
        }

        protected override EntitySetConfiguration<RndvStPp> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The set name comes from nameof, so it follows the class name.
            return builder.EntitySet<RndvStPp>(nameof(RndvStPp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStPp> typeConfig)
        {
            typeConfig.Ignore(x => x.FREQ_TP);
            // FREQ_TP is ignored first so FREQ_TP_STR can take over its name in the model;
            // INVERT_FREQ and INHERIT_AU repeat this swap.
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvPp);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Registers RndvStPpAu in the same builder, so both sets end up in one model.
            new RndvStPpAu_ModelBuilder().BuildModel(builder);
        }
    }
}
