/*
 * Describes how RndvSchAu rows are exposed through OData: a three-part key, an entity set named
 * after the type, and a reduced property list in which VALUE_MAIN takes the public name VALUE.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSchAu_ModelBuilder : ModelBuilderBase<RndvSchAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSchAu> typeConfig)
        {
            // Each HasKey call adds one more key property, so SCH, AU and AUSEQ together form a
            // composite key.
            typeConfig.HasKey(x => x.SCH);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvSchAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSchAu>(nameof(RndvSchAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSchAu> typeConfig)
        {
            // VALUE is ignored before VALUE_MAIN is renamed, so only one property carries that
            // name.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvSch);
            typeConfig.Ignore(x => x.RndvSchAuLang);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
