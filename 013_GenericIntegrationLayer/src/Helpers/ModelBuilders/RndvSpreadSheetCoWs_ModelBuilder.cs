/*
 * Registers RndvSpreadSheetCoWs as an OData entity set keyed by SS_ID and ID together, hides three
 * of its members, and then builds the column and row types into the same model.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpreadSheetCoWs_ModelBuilder : ModelBuilderBase<RndvSpreadSheetCoWs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpreadSheetCoWs> typeConfig)
        {
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvSpreadSheetCoWs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpreadSheetCoWs>("RndvSpreadSheetCoWs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpreadSheetCoWs> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheet);
            typeConfig.Ignore(x => x.RndvSpreadSheetCol);
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing the same builder puts both types into this model; each of them hides its own
            // RndvSpreadSheetWs property, so no worksheet link is exposed from either side.
            new RndvSpreadSheetCoColumn_ModelBuilder().BuildModel(builder);
            new RndvSpreadSheetCoRow_ModelBuilder().BuildModel(builder);            
        }        
    }
}
