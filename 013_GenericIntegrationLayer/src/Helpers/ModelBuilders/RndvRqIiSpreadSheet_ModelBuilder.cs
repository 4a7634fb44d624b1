/*
 * Registers RndvRqIiSpreadSheet with a six-part key and then runs the cell builder against the
 * same ODataModelBuilder. As a result, both types end up in one model.
 */
using System.Linq.Expressions;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using Model = RnD.Model;

namespace GenericIntegrationLayer.Helpers.ModelBuilders {
    public class RndvRqIiSpreadSheet_ModelBuilder : ModelBuilderBase<Model.EF.RndvRqIiSpreadSheet> {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<Model.EF.RndvRqIiSpreadSheet> typeConfig) {
                        // All six HasKey calls add to a single composite key.
                        typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.ID);

        }

        protected override EntitySetConfiguration<Model.EF.RndvRqIiSpreadSheet> RegisterEntitySet(ODataModelBuilder builder) {
            return builder.EntitySet<Model.EF.RndvRqIiSpreadSheet>("RndvRqIiSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<Model.EF.RndvRqIiSpreadSheet> typeConfig) {
            // The RndvSpreadSheet reference is hidden, so the exposed type carries no navigation
            // through it.
            typeConfig.Ignore(x => x.RndvSpreadSheet);
            
        }
        /// <summary>
        /// Passing the same builder lets the cell builder add its key, entity set and ignores to
        /// this model rather than to a separate one.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder) {
            new RndvRqIiSpreadSheetCell_ModelBuilder().BuildModel(builder);

        }
    }
}
