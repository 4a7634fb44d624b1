/*
 * Configures RndvIpIePs for an OData model and brings its child types in with it. After the key,
 * the set name and the property rules, BuildRelatedEntities runs the RndvIpIePsAu and RndvIpIePsDa
 * builders against the same ODataModelBuilder, so all three types land in one model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIePs_ModelBuilder : ModelBuilderBase<RndvIpIePs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIePs> typeConfig)
        {
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.IE_SEQ);
            typeConfig.HasKey(x => x.PR_SEQ);
        }

        protected override EntitySetConfiguration<RndvIpIePs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIePs>("RndvIpIePs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIePs> typeConfig)
        {
            // FREQ_TP is hidden and FREQ_TP_STR takes its name, so clients see the value of
            // FREQ_TP_STR under the name FREQ_TP.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            // The same swap is used for the description: SHORT_DESC_MAIN becomes SHORT_DESC, and
            // SHORT_DESC_COMPUTED is exposed as SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            // These members are left out of the EDM type entirely, so clients can't select or
            // filter on them.
            typeConfig.Ignore(x => x.RndvIpIe);
            typeConfig.Ignore(x => x.RndvPr);
            typeConfig.Ignore(x => x.RndvIpIePsLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
  


        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both children are registered on the builder passed in, so their entity sets appear
            // in the same model as RndvIpIePs.
            new RndvIpIePsAu_ModelBuilder().BuildModel(builder);
            new RndvIpIePsDa_ModelBuilder().BuildModel(builder);
        }
    }
}
