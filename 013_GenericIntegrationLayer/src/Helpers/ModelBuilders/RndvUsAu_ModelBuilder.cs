namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;

    /// <summary>
    /// Auto generated OData model builder class for <see cref="RndvUsAu"/> entity. 
    ///</summary>
    public class RndvUsAu_ModelBuilder: ModelBuilderBase<RndvUsAu>
    {
        /// <summary>
        /// Registers keys for OData modelbuilder entity type
        /// </summary>
        /// <param name="typeConfig">Entity model type</param>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUsAu> typeConfig)
        {
            // The three HasKey calls build one composite key of US, AU and AUSEQ, so AUSEQ
            // separates repeated values of the same attribute for one user.
            typeConfig.HasKey(x => x.US);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        /// <summary>
        /// Registers entity set name with model type
        /// </summary>
        /// <param name="builder">Odata model builder instance.</param>
        /// <returns>Entity set configuration for given entity model type.</returns>
        protected override EntitySetConfiguration<RndvUsAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The entity set name is the published collection name that clients address.
            return builder.EntitySet<RndvUsAu>("RndvUsAu");
        }

        /// <summary>
        /// To ignore properties that are not required to be included in entity metadata. OR for changing the properties name.
        /// </summary>
        /// <param name="typeConfig">The entity model type</param>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUsAu> typeConfig)
        {
            // VALUE is hidden so that VALUE_MAIN can take its published name, and the computed
            // form is exposed separately as "VALUE_TRANSLATED".
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            // Ignoring Navigation Property
            typeConfig.Ignore(x => x.RndvUsAuLang);

            // Internal history and transaction fields are left out of the metadata.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
