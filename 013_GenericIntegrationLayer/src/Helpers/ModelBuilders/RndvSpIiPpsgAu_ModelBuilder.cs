/*
 * Registers RndvSpIiPpsgAu as an OData entity set keyed on six properties, with no property
 * changes of its own.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiPpsgAu_ModelBuilder : ModelBuilderBase<RndvSpIiPpsgAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiPpsgAu> typeConfig)
        {
            // Composite key: SP and SP_VERSION, the two node values, and AU with AU_VERSION must
            // all match to address one entity.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AU_VERSION);
        }

        protected override EntitySetConfiguration<RndvSpIiPpsgAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiPpsgAu>("RndvSpIiPpsgAu");
        }
    }
}
