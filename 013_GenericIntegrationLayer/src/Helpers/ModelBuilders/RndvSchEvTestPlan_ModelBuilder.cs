/*
 * Configures the RndvSchEvTestPlan entity for the OData model. It keys the entity by ID, exposes
 * it as the "RndvSchEvTestPlan" set, swaps two fields for their _STR counterparts under the
 * original names, and hides RndvSchEv.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Model builder registry for RndvSchEvTestPlan.
    /// </summary>
    public class RndvSchEvTestPlan_ModelBuilder : ModelBuilderBase<RndvSchEvTestPlan>
    {
        /// <summary>
        /// Registers the model's entity keys.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSchEvTestPlan> typeConfig)
        {
            typeConfig.HasKey(x => x.ID);
        }

        /// <summary>
        /// Registers the entity set.
        /// </summary>
        protected override EntitySetConfiguration<RndvSchEvTestPlan> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSchEvTestPlan>("RndvSchEvTestPlan");
        }

        /// <summary>
        /// Removes unwanted properties.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSchEvTestPlan> typeConfig)
        {
            // The _STR property is published under the ignored property's name, so clients see
            // OBJ_TYPE and ASSIGNMENT_STATE holding the _STR values.
            typeConfig.Ignore(x => x.OBJ_TYPE);
            typeConfig.Property(x => x.OBJ_TYPE_STR).Name = "OBJ_TYPE";

            typeConfig.Ignore(x => x.ASSIGNMENT_STATE);
            typeConfig.Property(x => x.ASSIGNMENT_STATE_STR).Name = "ASSIGNMENT_STATE";

            typeConfig.Ignore(x => x.RndvSchEv);
        }
    }
}
