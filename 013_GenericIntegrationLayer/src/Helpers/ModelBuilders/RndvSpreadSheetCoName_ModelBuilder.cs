/*
 * Registers RndvSpreadSheetCoName as an OData entity set of the same name and hides its
 * RndvSpreadSheet property.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpreadSheetCoName_ModelBuilder : ModelBuilderBase<RndvSpreadSheetCoName>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpreadSheetCoName> typeConfig)
        {
            typeConfig.HasKey(x => x.SS_ID);
            // Name is part of the key, so records sharing one SS_ID are told apart by Name.
            typeConfig.HasKey(x => x.Name);
        }

        protected override EntitySetConfiguration<RndvSpreadSheetCoName> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpreadSheetCoName>("RndvSpreadSheetCoName");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpreadSheetCoName> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheet);
        }
    }
}
