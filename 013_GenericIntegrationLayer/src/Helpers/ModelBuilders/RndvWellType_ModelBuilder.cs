namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Common.Enums;
    using RnD.Model.EF;

    /// <summary>
    /// Auto generated OData model builder class for <see cref="RndvWellType"/> entity. 
    ///</summary>
    public class RndvWellType_ModelBuilder: ModelBuilderBase<RndvWellType>
    {
        /// <summary>
        /// Registers keys for OData modelbuilder entity type
        /// </summary>
        /// <param name="typeConfig">Entity model type</param>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWellType> typeConfig)
        {
            // WELL_TP is the only key for a well type.
            typeConfig.HasKey(x => x.WELL_TP);
        }

        /// <summary>
        /// To ignore properties that are not required to be included in entity metadata. OR for changing the properties name.
        /// </summary>
        /// <param name="typeConfig">The entity model type</param>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWellType> typeConfig)
        {
            // The raw flag is hidden and its text form is published under the name "LOG_HS".
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            // Internal history and transaction fields are hidden, the same set that the other
            // builders hide.
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.TR_SEQ);            typeConfig.Ignore(x => x.EV_SEQ);            typeConfig.Ignore(x => x.EnableHistory);            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        /// <summary>
        /// Registers entity set name with model type
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        /// <returns>Entity set configuration for given entity model type.</returns>
        protected override EntitySetConfiguration<RndvWellType> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name becomes the published collection name that clients address.
            return builder.EntitySet<RndvWellType>("RndvWellType");
        }
    }
}
