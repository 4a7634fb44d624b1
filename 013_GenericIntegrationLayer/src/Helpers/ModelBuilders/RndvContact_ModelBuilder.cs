/*
 * Configures the RndvContact entity for the OData model. CONTACT is the key and the set is named
 * "RndvContact". Four fields are replaced by their _STR twins, which carry the original names, and
 * navigation and surrogate history fields are hidden. BuildRelatedEntities then registers
 * RndvContactDc and RndvContactAu in the same ODataModelBuilder, so building contacts brings both
 * child sets along.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;
    using System.Diagnostics.CodeAnalysis;

    [ExcludeFromCodeCoverage]
    public class RndvContact_ModelBuilder : ModelBuilderBase<RndvContact>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvContact> typeConfig)
        {
            typeConfig.HasKey(x => x.CONTACT);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvContact> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvContact>("RndvContact");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvContact> typeConfig)
        {
            //null-typed properties
            typeConfig.Ignore(x => x.APPLICATION_USER);
            // Each raw property is ignored before its _STR counterpart is renamed to the same
            // name, because the EDM type cannot carry two properties with the same name, such as
            // APPLICATION_USER.
            typeConfig.Property(x => x.APPLICATION_USER_STR).Name = "APPLICATION_USER";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            //Navigation properties
            typeConfig.Ignore(x => x.RndvContactAc);
            typeConfig.Ignore(x => x.RndvContactIc);
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvUs);


            //Non-data-model surogate properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both child builders receive this same builder instance, so their sets are added to
            // this model rather than to a separate one.
            new RndvContactDc_ModelBuilder().BuildModel(builder);
            new RndvContactAu_ModelBuilder().BuildModel(builder);
        }
    }
}
