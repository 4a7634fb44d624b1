namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;

    /// <summary>
    /// Auto generated OData model builder class for <see cref="RndvUsCm"/> entity. 
    ///</summary>
    public class RndvUsCm_ModelBuilder: ModelBuilderBase<RndvUsCm>
    {
        /// <summary>
        /// Registers keys for OData modelbuilder entity type
        /// </summary>
        /// <param name="typeConfig">Entity model type</param>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUsCm> typeConfig)
        {
            // US and CM together form a composite key, so a user can be linked to many comments
            // and each pair is addressed by both values.
            typeConfig.HasKey(x => x.US);
            typeConfig.HasKey(x => x.CM);
        }

        /// <summary>
        /// Registers entity set name with model type
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        /// <returns>Entity set configuration for given entity model type.</returns>
        protected override EntitySetConfiguration<RndvUsCm> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name becomes the published collection name.
            return builder.EntitySet<RndvUsCm>("RndvUsCm");
        }

        /// <summary>
        /// To ignore properties that are not required to be included in entity metadata. OR for changing the properties name.
        /// </summary>
        /// <param name="typeConfig">The entity model type</param>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUsCm> typeConfig)
        {
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvUs);
            
            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvCm);

            // Internal history and transaction fields are hidden, in the same way as on the other
            // link entities.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
