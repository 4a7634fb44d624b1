/*
 * Adds RndvWfIiFormula to the OData model as the RndvWfIiFormula set, keyed by six properties.
 * With no IgnoreProperties override, this builder hides and renames nothing itself.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfIiFormula_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfIiFormula>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIiFormula> typeConfig)
        {
            // ID alone is not the key here; a row is addressed by ID together with WF, IC, ICNODE,
            // II and IINODE.
            typeConfig.HasKey(x => x.ID);
            typeConfig.HasKey(x => x.WF);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvWfIiFormula> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfIiFormula>("RndvWfIiFormula");
        }
    }
}
