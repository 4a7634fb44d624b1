/*
 * Puts RndvRqIiPpsgRow into the OData model with a five-part composite key and an entity set named
 * after the type. It also reshapes the property list so that string, main and computed variants
 * take over the names of the members that are hidden.
 */
using System.Linq.Expressions;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using Model = RnD.Model;

namespace GenericIntegrationLayer.Helpers.ModelBuilders {
    public class RndvRqIiPpsgRow_ModelBuilder : ModelBuilderBase<Model.EF.RndvRqIiPpsgRow> {
        /// <summary>
        /// Each HasKey call adds one more property to the key, so a row is addressed only by all
        /// five values together.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<Model.EF.RndvRqIiPpsgRow> typeConfig) {
                        typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.PR_SEQ);

        }

        protected override EntitySetConfiguration<Model.EF.RndvRqIiPpsgRow> RegisterEntitySet(ODataModelBuilder builder) {
            return builder.EntitySet<Model.EF.RndvRqIiPpsgRow>("RndvRqIiPpsgRow");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<Model.EF.RndvRqIiPpsgRow> typeConfig) {
            typeConfig.Ignore(x => x.FREQ_TP);
            // The original is ignored before its replacement is renamed, so clients see the string
            // form under the name FREQ_TP and no two properties share that name.
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            // Computed text gets a _TRANSLATED suffix: SHORT_DESC_MAIN is exposed as SHORT_DESC
            // and SHORT_DESC_COMPUTED as SHORT_DESC_TRANSLATED.
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            // These members are left out entirely, with nothing renamed into their place.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION); 
            
        }
    }
}
