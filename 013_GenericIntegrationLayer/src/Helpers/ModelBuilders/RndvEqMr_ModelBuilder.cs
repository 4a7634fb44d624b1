/*
 * Registers RndvEqMr in the OData model as the entity set "RndvEqMr", keyed by EQ, VERSION and CP
 * together. Its links to RndvCp and RndvEq and its history columns are kept out of the model, and
 * it registers no related entity sets.
 */
using GenericIntegrationLayer.Controllers;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEqMr_ModelBuilder : ModelBuilderBase<RndvEqMr>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqMr> typeConfig)
        {
            // The three HasKey calls build one composite key, so all three values are needed to
            // identify a row.
            typeConfig.HasKey(r => r.EQ);
            typeConfig.HasKey(r => r.VERSION);
            typeConfig.HasKey(r => r.CP);
        }

        protected override EntitySetConfiguration<RndvEqMr> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEqMr>("RndvEqMr");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqMr> typeConfig)
        {
            // Navigation properties and history fields are hidden from clients.
            typeConfig.Ignore(r => r.RndvCp);
            typeConfig.Ignore(r => r.RndvEq);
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
