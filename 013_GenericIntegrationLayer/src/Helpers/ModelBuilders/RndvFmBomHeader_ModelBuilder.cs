/*
 * Publishes RndvFmBomHeader as the OData entity set of the same name with RQ as its only key
 * property, so each RQ value must identify a single row; no properties are hidden or renamed here.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmBomHeader_ModelBuilder : ModelBuilderBase<RndvFmBomHeader>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmBomHeader> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
        }

        protected override EntitySetConfiguration<RndvFmBomHeader> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFmBomHeader>("RndvFmBomHeader");
        }
    }
}
