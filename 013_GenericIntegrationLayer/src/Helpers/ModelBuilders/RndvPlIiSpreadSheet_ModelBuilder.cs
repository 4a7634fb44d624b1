/*
 * Registers the spreadsheet entity as the set "RndvPlIiSpreadSheet" with a six-part key and hides
 * its RndvPlIi member. It then registers the cell entity on the same builder. It is itself invoked
 * from the RndvPlIi builder, so building RndvPlIi registers spreadsheets and cells as a chain.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlIiSpreadSheet_ModelBuilder : ModelBuilderBase<RndvPlIiSpreadSheet>
    {
        #region Implementation of ModelBuilderBase

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlIiSpreadSheet> typeConfig)
        {
            // The first five key parts are the same as the RndvPlIi key, and ID is added on top of
            // them.
            typeConfig.HasKey(x => x.PL);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvPlIiSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlIiSpreadSheet>("RndvPlIiSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlIiSpreadSheet> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvPlIi);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvPlIiSpreadSheetCell_ModelBuilder().BuildModel(builder);
        }

        #endregion
    }
}
