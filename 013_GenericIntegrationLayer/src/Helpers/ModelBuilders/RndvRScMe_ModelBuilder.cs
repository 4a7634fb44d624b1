/*
 * Configures how RndvRScMe appears in an ASP.NET OData model by overriding ModelBuilderBase hooks.
 * It declares a composite key and registers the entity set under the type's own name. It hides raw
 * members behind companion properties published under the original names, and adds the cell
 * entity's configuration to the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScMe_ModelBuilder : ModelBuilderBase<RndvRScMe>
    {
        /// <summary>
        /// Each HasKey call adds a property to one composite key, so all eight fields together
        /// identify a method result.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRScMe> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.REANALYSIS);
        }

        protected override EntitySetConfiguration<RndvRScMe> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string given to EntitySet is the entity set name clients address, here the same
            // as the type name.
            return builder.EntitySet<RndvRScMe>("RndvRScMe");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRScMe> typeConfig)
        {
            // Each pair removes the raw member and publishes its _STR companion under the raw
            // member's name, so clients see the original names while the values come from the
            // string properties. Without the Ignore, two properties would share one name in the
            // model.
            typeConfig.Ignore(x => x.ME_RESULT_EDITABLE);
            typeConfig.Property(x => x.ME_RESULT_EDITABLE_STR).Name = "ME_RESULT_EDITABLE";

            typeConfig.Ignore(x => x.MANUALLY_ENTERED);
            typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = "MANUALLY_ENTERED";

            typeConfig.Ignore(x => x.ALLOW_ADD);
            typeConfig.Property(x => x.ALLOW_ADD_STR).Name = "ALLOW_ADD";

            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";

            typeConfig.Ignore(x => x.CALIBRATION);
            typeConfig.Property(x => x.CALIBRATION_STR).Name = "CALIBRATION";

            typeConfig.Ignore(x => x.CONFIRM_COMPLETE);
            typeConfig.Property(x => x.CONFIRM_COMPLETE_STR).Name = "CONFIRM_COMPLETE";

            typeConfig.Ignore(x => x.AUTORECALC);
            typeConfig.Property(x => x.AUTORECALC_STR).Name = "AUTORECALC";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.DESCRIPTION);
            // DESCRIPTION is split in two: the _MAIN value takes the original name and the
            // _COMPUTED value appears as DESCRIPTION_TRANSLATED. VALUE_S below follows the same
            // pattern.
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            // These two members are left out of the model with no replacement property.
            typeConfig.Ignore(x => x.RndvRScMeLang);
            typeConfig.Ignore(x => x.RndvScMe);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The same builder is passed on, so whatever the cell builder registers lands in this
            // one model.
            new RndvRScMeCell_ModelBuilder().BuildModel(builder);
        }
    }
}
