/*
 * Builds the OData model entry for RndvRtSt as a set of overrides of ModelBuilderBase hooks: the
 * key, the entity set name, which properties are exposed and which related builders run. Flag-like
 * properties are exposed only through their string companions, under the original names.
 * Navigation and history fields are kept out of the model, and the RndvRtStAu builder is chained
 * in.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRtSt_ModelBuilder : ModelBuilderBase<RndvRtSt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRtSt> typeConfig)
        {
            // Each HasKey call adds one more key property, so the entity gets the composite key
            // (RT, VERSION, ST, SEQ) and a client must supply all four to address one row.
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvRtSt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRtSt>("RndvRtSt");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRtSt> typeConfig)
        {
            // The raw property is removed before its string companion is renamed to the same name,
            // so the two never share one name. The payload then carries FREQ_TP_STR's value under
            // the name FREQ_TP.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";


            // Both links back to parents are hidden, so the entity is served flat.
            typeConfig.Ignore(x => x.RndvRt);
            typeConfig.Ignore(x => x.RndvSt);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // RndvRtStAu is registered from here, so any builder that runs this one also gets that
            // set.
            new RndvRtStAu_ModelBuilder().BuildModel(builder);
        }
    }
}
