/*
 * Describes how RndvEqEqTp rows appear in the OData model. Each override receives either the
 * builder or the type configuration and adds one part: a three-part key, an entity set named after
 * the type, and the properties kept out of the model.
 */
using GenericIntegrationLayer.Controllers;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEqEqTp_ModelBuilder : ModelBuilderBase<RndvEqEqTp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqEqTp> typeConfig)
        {
            // Each HasKey call adds one more property to the key. EQ, VERSION and EQ_TP together
            // form a composite key, so a request must give all three to address one row.
            typeConfig.HasKey(r => r.EQ);
            typeConfig.HasKey(r => r.VERSION);
            typeConfig.HasKey(r => r.EQ_TP);
        }

        protected override EntitySetConfiguration<RndvEqEqTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEqEqTp>("RndvEqEqTp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqEqTp> typeConfig)
        {
            // The navigation properties and history fields are left out, so they appear neither in
            // responses nor in the service metadata.
            typeConfig.Ignore(r => r.RndvEq);
            typeConfig.Ignore(r => r.RndvEqTp);
            typeConfig.Ignore(r => r.EnableHistory);
            typeConfig.Ignore(r => r.TR_SEQ);
            typeConfig.Ignore(r => r.EV_SEQ);
            typeConfig.Ignore(r => r.WHAT);
            typeConfig.Ignore(r => r.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {

        }
    }
}
