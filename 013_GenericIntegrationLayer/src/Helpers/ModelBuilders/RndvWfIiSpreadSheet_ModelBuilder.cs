/*
 * Exposes RndvWfIiSpreadSheet as the RndvWfIiSpreadSheet OData set with a six-part key and hides
 * its two references, RndvWfIi and RndvSpreadSheet. Unlike most builders here, its override does
 * not ignore EnableHistory, TR_SEQ, EV_SEQ, WHAT or WHAT_DESCRIPTION.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfIiSpreadSheet_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfIiSpreadSheet>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIiSpreadSheet> typeConfig)
        {
            // The key combines WF, IC, IINODE, II, ID and ICNODE, the same six properties the
            // formula builder keys on.
            typeConfig.HasKey(x => x.WF);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.ID);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvWfIiSpreadSheet> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfIiSpreadSheet>("RndvWfIiSpreadSheet");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIiSpreadSheet> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvWfIi);
            typeConfig.Ignore(x => x.RndvSpreadSheet);
        }
    }
}
