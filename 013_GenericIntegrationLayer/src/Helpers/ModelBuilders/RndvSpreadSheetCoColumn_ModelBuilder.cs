/*
 * Registers RndvSpreadSheetCoColumn as an OData entity set of the same name, keyed by SS_ID, WS_ID
 * and ID together, since each HasKey call adds one key property.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpreadSheetCoColumn_ModelBuilder : ModelBuilderBase<RndvSpreadSheetCoColumn>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpreadSheetCoColumn> typeConfig)
        {
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvSpreadSheetCoColumn> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpreadSheetCoColumn>("RndvSpreadSheetCoColumn");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpreadSheetCoColumn> typeConfig)
        {
            // Ignoring RndvSpreadSheetWs leaves it out of the exposed type, so it cannot be
            // selected or expanded through this set.
            typeConfig.Ignore(x => x.RndvSpreadSheetWs);            
        }
    }
}
