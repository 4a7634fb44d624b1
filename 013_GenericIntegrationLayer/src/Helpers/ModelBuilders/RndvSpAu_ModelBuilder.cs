/*
 * Shapes how RndvSpAu appears in the OData model through the ModelBuilderBase hooks: a four-part
 * key, an entity set named RndvSpAu, and a trimmed property list in which two value fields are
 * published under new names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpAu_ModelBuilder : ModelBuilderBase<RndvSpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpAu> typeConfig)
        {
            // The key is the combination of SP, SP_VERSION, AU and AUSEQ, with each HasKey call
            // adding one part.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvSpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpAu>("RndvSpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            // VALUE is removed first, which frees its name for VALUE_MAIN.
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvSpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
