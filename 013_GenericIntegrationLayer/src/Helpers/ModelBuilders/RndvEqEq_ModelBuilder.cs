/*
 * Configures RndvEqEq for the OData model with a composite key of EQ, VERSION and EQ_CHILD, an
 * entity set named "RndvEqEq", and hidden navigation and history properties. It also passes the
 * same builder to RndvEqEqTp_ModelBuilder, so that type's configuration goes into the same model.
 */
using GenericIntegrationLayer.Controllers;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvEqEq_ModelBuilder : ModelBuilderBase<RndvEqEq>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqEq> typeConfig)
        {
            // The three HasKey calls add to one composite key rather than replacing each other.
            typeConfig.HasKey(r => r.EQ);
            typeConfig.HasKey(r => r.VERSION);
            typeConfig.HasKey(r => r.EQ_CHILD);
        }

        protected override EntitySetConfiguration<RndvEqEq> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvEqEq>("RndvEqEq");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqEq> typeConfig)
        {
            typeConfig.Ignore(r => r.RndvEq);
            typeConfig.Ignore(r => r.RndvEqChild);
            typeConfig.Ignore(r => r.EnableHistory);
            typeConfig.Ignore(r => r.TR_SEQ);
            typeConfig.Ignore(r => r.EV_SEQ);
            typeConfig.Ignore(r => r.WHAT);
            typeConfig.Ignore(r => r.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // A fresh instance is created on each call, and it shares only the builder passed in.
            new RndvEqEqTp_ModelBuilder().BuildModel(builder);
        }
    }
}
