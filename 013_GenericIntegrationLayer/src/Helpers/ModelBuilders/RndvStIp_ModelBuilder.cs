/*
 * Configures RndvStIp for the OData model, swaps several properties for counterparts published
 * under the original names, and through BuildRelatedEntities also registers RndvStIpAu on the same
 * builder.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStIp_ModelBuilder : ModelBuilderBase<RndvStIp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStIp> typeConfig)
        {
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvStIp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStIp>("RndvStIp");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStIp> typeConfig)
        {

            // Each pair drops a property and renames its _STR counterpart to the dropped name, so
            // clients see FREQ_TP, INVERT_FREQ, INHERIT_AU, IS_PROTECTED and HIDDEN with the
            // counterpart's values; without the Ignore, two properties would share one name.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

            // As with VALUE in the Au builders, DSP_TITLE is hidden and its MAIN and COMPUTED
            // counterparts are published as DSP_TITLE and DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvStIpLang);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // A fresh builder is created on each call and handed this same ODataModelBuilder, so
            // RndvStIpAu joins this model rather than a separate one.
            new RndvStIpAu_ModelBuilder().BuildModel(builder);
        }

    }
}
