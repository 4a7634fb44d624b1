/*
 * Configures how RndvAuList appears in the OData model under the entity set "RndvAuList". The key
 * is the composite of AU, VERSION and SEQ, and some internal members are hidden. Two properties
 * are exposed under other names: VALUE_MAIN as "VALUE" and VALUE_COMPUTED as "VALUE_TRANSLATED".
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using RnD.Model.EF;
    using Microsoft.AspNet.OData.Builder;
    using RnD.Common.Enums;

    public class RndvAuList_ModelBuilder : ModelBuilderBase<RndvAuList>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvAuList> typeConfig)
        {
            // Each HasKey call adds one more property, so the key is the combination of all three.
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvAuList> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvAuList>("RndvAuList");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvAuList> typeConfig)
        {
            // The CLR VALUE property is ignored first so that its name is free for VALUE_MAIN on
            // the next line.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvAuListLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
