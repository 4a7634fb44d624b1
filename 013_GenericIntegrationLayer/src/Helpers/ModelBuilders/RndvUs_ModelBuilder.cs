namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Common.Enums;
    using RnD.Model.EF;

    /// <summary>
    /// Auto generated OData model builder class for <see cref="RndvUs"/> entity. 
    ///</summary>
    public class RndvUs_ModelBuilder: ModelBuilderBase<RndvUs>
    {
        /// <summary>
        /// Registers keys for OData modelbuilder entity type
        /// </summary>
        /// <param name="typeConfig">Entity model type</param>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUs> typeConfig)
        {
            // US alone is the key, so each user record is addressed by that single value.
            typeConfig.HasKey(x => x.US);
        }

        /// <summary>
        /// Registers entity set name with model type
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        /// <returns>Entity set configuration for given entity model type.</returns>
        protected override EntitySetConfiguration<RndvUs> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name becomes the published collection name, and changing it changes
            // the service URL.
            return builder.EntitySet<RndvUs>("RndvUs");
        }

        /// <summary>
        /// To ignore properties that are not required to be included in entity metadata. OR for changing the properties name.
        /// </summary>
        /// <param name="typeConfig">The entity model type</param>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUs> typeConfig)
        {
            // Each flag is hidden and its string form takes over the original name, so a client
            // filtering on "IS_TEMPLATE" works against the text value.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            // The NAMED_USER and EXTERNAL flags follow the same pattern, so any new flag should
            // get both the Ignore call and the rename to keep its published name.
            typeConfig.Ignore(x => x.NAMED_USER);
            typeConfig.Property(x => x.NAMED_USER_STR).Name = "NAMED_USER";

            typeConfig.Ignore(x => x.EXTERNAL);
            typeConfig.Property(x => x.EXTERNAL_STR).Name = "EXTERNAL";

            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvContact);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvSc);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvRq);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvDc);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvWs);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvScMe);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvSch);

            // Internal history and transaction fields are hidden from the metadata.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        /// <summary>
        /// To register other entities that are related to this model.
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The user attribute, user comment and comment entity sets are registered along with
            // users, so all of them are published whenever this builder runs.
            new RndvUsAu_ModelBuilder().BuildModel(builder);
            new RndvUsCm_ModelBuilder().BuildModel(builder);
            new RndvComment_ModelBuilder().BuildModel(builder);
        }
    }
}
