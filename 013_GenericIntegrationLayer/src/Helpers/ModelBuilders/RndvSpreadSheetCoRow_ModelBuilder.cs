/*
 * Registers RndvSpreadSheetCoRow as an OData entity set of the same name, keyed by SS_ID, WS_ID
 * and ID together, since each HasKey call adds one key property.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpreadSheetCoRow_ModelBuilder : ModelBuilderBase<RndvSpreadSheetCoRow>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpreadSheetCoRow> typeConfig)
        {
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvSpreadSheetCoRow> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpreadSheetCoRow>("RndvSpreadSheetCoRow");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpreadSheetCoRow> typeConfig)
        {
            // These three members are dropped from the exposed type, so none of them can be
            // selected or expanded.
            typeConfig.Ignore(x => x.RndvSpreadSheetWs);
            typeConfig.Ignore(x => x.RndvIpIeSpreadSheetCell);
            typeConfig.Ignore(x => x.RndvMtCellSpreadSheetCell);
        }
    }
}
