/*
 * Describes the spreadsheet entity that sits under a code. It declares a six-part key and an
 * entity set and hides two navigations. It then hands off to the cell builder, so both types are
 * registered in the same ODataModelBuilder. RndvScIi_ModelBuilder is the builder that reaches this
 * one.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Enfoque ModelBuilding para PLANTILLA SPREADSHEET (Relaciones Sistema -> Campo -> Hoja -> Columna -> Row) 
    /// </summary>
    public class RndvScIiSpreadSheet_ModelBuilder : ModelBuilderBase<RndvScIiSpreadSheet>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScIiSpreadSheet> typeConfig)
        {
            // The first five key parts (SC, IC, ICNODE, II, IINODE) repeat the RndvScIi key. ID
            // tells apart spreadsheets that share those five values.
            typeConfig.HasKey<decimal>(x => x.SC);
            typeConfig.HasKey<decimal>(x => x.IC);
            typeConfig.HasKey<decimal>(x => x.ICNODE);
            typeConfig.HasKey<decimal>(x => x.II);
            typeConfig.HasKey<decimal>(x => x.IINODE);
            typeConfig.HasKey<decimal>(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvScIiSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScIiSpreadSheet>("RndvScIiSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScIiSpreadSheet> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvScIi);
            typeConfig.Ignore(x => x.RndvSpreadSheet);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing the caller's builder on makes cells part of the same model.
            new RndvScIiSpreadSheetCell_ModelBuilder().BuildModel(builder);
        }
    }
}
