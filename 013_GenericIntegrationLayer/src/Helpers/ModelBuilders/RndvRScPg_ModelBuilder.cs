/*
 * Configures how RndvRScPg appears in an OData model, following the same ModelBuilderBase override
 * pattern as the parameter-level builder. It declares a three-part key and names the entity set.
 * It replaces a group of properties with their _STR counterparts under the original names and
 * splits DESCRIPTION and VALUE_S into a main and a translated property. Unlike RndvRScPa, it
 * registers no related builders.
 */
using Microsoft.AspNet.OData.Builder;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScPg_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvRScPg>
    {
        /// <summary>
        /// Repeated HasKey calls build up a composite key of SC, PG and PGNODE. All three are
        /// needed to identify a single record.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvRScPg> typeConfig)
                {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
                }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvRScPg> RegisterEntitySet(ODataModelBuilder builder) => builder.EntitySet<RnD.Model.EF.RndvRScPg>("RndvRScPg");

        /// <summary>
        /// Each Ignore removes a property from the model, and the following line publishes its _STR
        /// counterpart under the freed name. For example, ACTIVE_STR is what clients read and write
        /// as ACTIVE.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvRScPg> typeConfig)
        {
            typeConfig.Ignore(x => x.MANUALLY_ENTERED);
            typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = "MANUALLY_ENTERED";

            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";

            typeConfig.Ignore(x => x.CONFIRM_ASSIGN);
            typeConfig.Property(x => x.CONFIRM_ASSIGN_STR).Name = "CONFIRM_ASSIGN";

            typeConfig.Ignore(x => x.ALLOW_ANY_PR);
            typeConfig.Property(x => x.ALLOW_ANY_PR_STR).Name = "ALLOW_ANY_PR";

            typeConfig.Ignore(x => x.NEVER_CREATE_METHODS);
            typeConfig.Property(x => x.NEVER_CREATE_METHODS_STR).Name = "NEVER_CREATE_METHODS";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            // DESCRIPTION_MAIN takes over the name DESCRIPTION, while DESCRIPTION_COMPUTED is
            // exposed as DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            // Both navigation properties are left out of the model, so RndvRScPg is exposed
            // without these links.
            typeConfig.Ignore(x => x.RndvRScPgLang);

            typeConfig.Ignore(x => x.RndvScPg);
        }
    }
}
