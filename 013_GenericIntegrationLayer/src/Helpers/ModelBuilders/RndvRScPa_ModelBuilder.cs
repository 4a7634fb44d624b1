/*
 * Configures how RndvRScPa appears in an OData (Microsoft.AspNet.OData) model, as one of the
 * ModelBuilderBase overrides. It declares the entity's key and names its entity set. It hides a
 * group of properties and publishes their _STR, _MAIN or _COMPUTED counterparts under the hidden
 * names. It also has the builders for the Spa, Spb and Spc entities add their types to the same
 * ODataModelBuilder.
 */
using Microsoft.AspNet.OData.Builder;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScPa_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvRScPa>
    {
        /// <summary>
        /// Each HasKey call adds one more property to the key instead of replacing it. The result
        /// is a composite key of SC, PG, PGNODE, PA and PANODE, in that order, and a client must
        /// supply all five to address one entity.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvRScPa> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
        }

        /// <summary>
        /// The entity set name "RndvRScPa" is the name clients use to reach this set in OData URLs.
        /// </summary>
        protected override EntitySetConfiguration<RnD.Model.EF.RndvRScPa> RegisterEntitySet(ODataModelBuilder builder) => builder.EntitySet<RnD.Model.EF.RndvRScPa>("RndvRScPa");

        /// <summary>
        /// Each pair of lines drops a property from the model and renames its _STR counterpart to
        /// the dropped property's name. Clients see, for example, VALID_SPECSA with the value of
        /// VALID_SPECSA_STR. Without the Ignore, the model would hold two properties with the same
        /// name.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvRScPa> typeConfig)
        {
            typeConfig.Ignore(x => x.VALID_SPECSA);
            typeConfig.Property(x => x.VALID_SPECSA_STR).Name = "VALID_SPECSA";

            typeConfig.Ignore(x => x.VALID_SPECSB);
            typeConfig.Property(x => x.VALID_SPECSB_STR).Name = "VALID_SPECSB";

            typeConfig.Ignore(x => x.VALID_SPECSC);
            typeConfig.Property(x => x.VALID_SPECSC_STR).Name = "VALID_SPECSC";

            typeConfig.Ignore(x => x.VALID_LIMITSA);
            typeConfig.Property(x => x.VALID_LIMITSA_STR).Name = "VALID_LIMITSA";

            typeConfig.Ignore(x => x.VALID_LIMITSB);
            typeConfig.Property(x => x.VALID_LIMITSB_STR).Name = "VALID_LIMITSB";

            typeConfig.Ignore(x => x.VALID_LIMITSC);
            typeConfig.Property(x => x.VALID_LIMITSC_STR).Name = "VALID_LIMITSC";

            typeConfig.Ignore(x => x.VALID_TARGETA);
            typeConfig.Property(x => x.VALID_TARGETA_STR).Name = "VALID_TARGETA";

            typeConfig.Ignore(x => x.VALID_TARGETB);
            typeConfig.Property(x => x.VALID_TARGETB_STR).Name = "VALID_TARGETB";

            typeConfig.Ignore(x => x.VALID_TARGETC);
            typeConfig.Property(x => x.VALID_TARGETC_STR).Name = "VALID_TARGETC";

            typeConfig.Ignore(x => x.MANUALLY_ENTERED);
            typeConfig.Property(x => x.MANUALLY_ENTERED_STR).Name = "MANUALLY_ENTERED";

            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";

            typeConfig.Ignore(x => x.CONFIRM_UID);
            typeConfig.Property(x => x.CONFIRM_UID_STR).Name = "CONFIRM_UID";

            typeConfig.Ignore(x => x.ALLOW_ANY_ME);
            typeConfig.Property(x => x.ALLOW_ANY_ME_STR).Name = "ALLOW_ANY_ME";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";

            typeConfig.Ignore(x => x.CALC_METHOD);
            typeConfig.Property(x => x.CALC_METHOD_STR).Name = "CALC_METHOD";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            // DESCRIPTION is split into two published properties: DESCRIPTION_MAIN takes the name
            // DESCRIPTION and DESCRIPTION_COMPUTED is published as DESCRIPTION_TRANSLATED. VALUE_S
            // below is handled the same way.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = "VALUE_S";
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";

            // These two navigation properties are left out, so the entity is exposed without links
            // to these related types.
            typeConfig.Ignore(x => x.RndvRScPaLang);

            typeConfig.Ignore(x => x.RndvScPa);
        }

        /// <summary>
        /// Each related builder calls BuildModel on the same builder instance, so the Spa, Spb and
        /// Spc types become part of this model rather than a separate one.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvRScPaSpa_ModelBuilder().BuildModel(builder);
            new RndvRScPaSpb_ModelBuilder().BuildModel(builder);
            new RndvRScPaSpc_ModelBuilder().BuildModel(builder);
        }
    }
}
