/*
 * Registers RndvIpIeSpreadSheet in an OData model with a five-part composite key and hides two
 * members. Through BuildRelatedEntities it also registers the cell type on the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIeSpreadSheet_ModelBuilder : ModelBuilderBase<RndvIpIeSpreadSheet>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIeSpreadSheet> typeConfig)
        {
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvIpIeSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIeSpreadSheet>("RndvIpIeSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIeSpreadSheet> typeConfig)
        {
            // Only these two members are removed from the EDM type here.
            typeConfig.Ignore(x => x.RndvIpIe);
            typeConfig.Ignore(x => x.RndvSpreadSheet);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // A new cell builder is created on each call and given the same ODataModelBuilder, so
            // the cell entity set joins this model.
            new RndvIpIeSpreadSheetCell_ModelBuilder().BuildModel(builder);
        }
    }
}
