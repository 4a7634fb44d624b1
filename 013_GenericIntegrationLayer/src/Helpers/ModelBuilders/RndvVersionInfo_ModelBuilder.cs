namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;

    /// <summary>
    /// Auto generated OData model builder class for <see cref="RndvVersionInfo"/> entity. 
    ///</summary>
    public class RndvVersionInfo_ModelBuilder: ModelBuilderBase<RndvVersionInfo>
    {
        /// <summary>
        /// Registers keys for OData modelbuilder entity type
        /// </summary>
        /// <param name="typeConfig">Entity model type</param>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvVersionInfo> typeConfig)
        {
            // DATE is the only key, so two version records with the same DATE value cannot be told
            // apart through the service.
            typeConfig.HasKey(x => x.DATE);
        }

        /// <summary>
        /// Registers entity set name with model type
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        /// <returns>Entity set configuration for given entity model type.</returns>
        protected override EntitySetConfiguration<RndvVersionInfo> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name becomes the published collection name.
            return builder.EntitySet<RndvVersionInfo>("RndvVersionInfo");
        }
    }
}
