namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Common.Enums;
    using RnD.Model.EF;

    /// <summary>
    /// Auto generated OData model builder class for <see cref="RndvUp"/> entity. 
    ///</summary>
    public class RndvUp_ModelBuilder: ModelBuilderBase<RndvUp>
    {
        /// <summary>
        /// Registers keys for OData modelbuilder entity type
        /// </summary>
        /// <param name="typeConfig">Entity model type</param>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUp> typeConfig)
        {
            // Each HasKey call adds a property to the key rather than replacing it, so UP and
            // VERSION together form a composite key and both must be given to address a single
            // record.
            typeConfig.HasKey(x => x.UP);
            typeConfig.HasKey(x => x.VERSION);
        }

        /// <summary>
        /// Registers entity set name with model type
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        /// <returns>Entity set configuration for given entity model type.</returns>
        protected override EntitySetConfiguration<RndvUp> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name becomes the published collection name, so renaming it changes
            // the service URL that clients call.
            return builder.EntitySet<RndvUp>("RndvUp");
        }

        /// <summary>
        /// To ignore properties that are not required to be included in entity metadata. OR for changing the properties name.
        /// </summary>
        /// <param name="typeConfig">The entity model type</param>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUp> typeConfig)
        {
            // The raw flag is hidden and its text form is published under the original name, so
            // clients see "LOG_HS" holding the string value.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            // The same hide-and-rename pattern is used here, and the raw and text properties must
            // not both end up with the same published name.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvLcFaUps);

            // History and transaction tracking fields are internal bookkeeping and are kept out of
            // the published metadata.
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
            // Building these related models here registers their entity sets in the same model
            // whenever this builder runs.
            new RndvUpAu_ModelBuilder().BuildModel(builder);
            new RndvUpFa_ModelBuilder().BuildModel(builder);
            new RndvUpTk_ModelBuilder().BuildModel(builder);
            new RndvUpUs_ModelBuilder().BuildModel(builder);
        }
    }
}
