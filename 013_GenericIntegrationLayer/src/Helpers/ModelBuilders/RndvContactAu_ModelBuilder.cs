/*
 * Registers RndvContactAu in the OData model with a three-part key and the set name
 * "RndvContactAu". It exposes VALUE in main and translated forms and hides the parent contact, the
 * language rows and the history surrogates. RndvContact_ModelBuilder builds it as one of its
 * related entities.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;
    using System.Diagnostics.CodeAnalysis;

    [ExcludeFromCodeCoverage]
    public class RndvContactAu_ModelBuilder : ModelBuilderBase<RndvContactAu>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvContactAu> typeConfig)
        {
            typeConfig.HasKey(x => x.CONTACT);
            typeConfig.HasKey(x => x.AU);
            // CONTACT, AU and AUSEQ together form the composite key, and each HasKey call appends
            // one part.
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvContactAu> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvContactAu>("RndvContactAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvContactAu> typeConfig)
        {
            //Multilinguals
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            //Navigation properties
            typeConfig.Ignore(x => x.RndvContact);
            typeConfig.Ignore(x => x.RndvContactAuLang);

            //Non-data-model surogate properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
