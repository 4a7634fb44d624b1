/*
 * Publishes RndvIeList as an OData entity set keyed on three properties. It replaces VALUE with
 * its main and computed variants and hides the remaining unneeded fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIeList_ModelBuilder : ModelBuilderBase<RndvIeList>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIeList> typeConfig)
        {
            // The repeated HasKey calls build a composite key: a row is identified by VERSION, IE
            // and SEQ together, so two rows may share VERSION and IE as long as SEQ differs.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvIeList> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIeList>("RndvIeList");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIeList> typeConfig)
        {
            //Ignore not needed properties
            typeConfig.Ignore(x => x.VALUE);
            // VALUE is ignored above so VALUE_MAIN can be published under that name, with
            // VALUE_COMPUTED shown as VALUE_TRANSLATED.
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            //Ignore navigation properties
            typeConfig.Ignore(x => x.RndvIeListLang);
            // These scalar fields are kept out of the model alongside the navigation property.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
