/*
 * Describes RndvRqIiSpreadSheetCell for the OData model: a four-part composite key, an entity set
 * named after the type, and members kept out of the exposed shape.
 */
using System.Linq.Expressions;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using Model = RnD.Model;

namespace GenericIntegrationLayer.Helpers.ModelBuilders {
    public class RndvRqIiSpreadSheetCell_ModelBuilder : ModelBuilderBase<Model.EF.RndvRqIiSpreadSheetCell> {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<Model.EF.RndvRqIiSpreadSheetCell> typeConfig) {
                        // Successive HasKey calls build one composite key, so a cell is addressed
                        // by SS_ID, WS_ID, ROW_ID and ID together.
                        typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);

        }

        protected override EntitySetConfiguration<Model.EF.RndvRqIiSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder) {
            return builder.EntitySet<Model.EF.RndvRqIiSpreadSheetCell>("RndvRqIiSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<Model.EF.RndvRqIiSpreadSheetCell> typeConfig) {
            // Ignoring the RndvSpreadSheetRow reference leaves the exposed cell type without that
            // navigation.
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION); 
            
        }
    }
}
