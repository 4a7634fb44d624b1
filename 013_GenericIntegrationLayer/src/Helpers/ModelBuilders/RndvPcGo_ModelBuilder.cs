/*
 * Registers RndvPcGo as the OData entity set RndvPcGo keyed by ID. Only the key and entity set are
 * configured here, with no property renames or related builders.
 */
using RnD.Model.EF;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPcGo_ModelBuilder : ModelBuilderBase<RndvPcGo>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPcGo> typeConfig)
        {
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvPcGo> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPcGo>("RndvPcGo");
        }
    }
}
