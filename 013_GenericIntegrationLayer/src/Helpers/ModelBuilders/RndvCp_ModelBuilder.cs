/*
 * Registers the RndvCp entity for OData with CP as its single decimal key, an entity set of the
 * same name, and two navigation properties hidden from the model.
 */
using System.Web.Http;
using RnD.Model.EF;
using RnD.BusinessLayer.Interfaces;
using System.Linq.Expressions;
using RnD.Security;
using System.Security.Permissions;
using Microsoft.AspNet.OData.Query;
using System.Net.Http.Formatting;
using Microsoft.AspNet.OData.Routing;
using Microsoft.AspNet.OData.Builder;
using Microsoft.AspNet.OData.Extensions;
using Microsoft.AspNet.OData;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvCp_ModelBuilder : ModelBuilderBase<RndvCp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCp> typeConfig)
        {
            // The generic argument must match the property's type, which is decimal here.
            typeConfig.HasKey<decimal>(x => x.CP);
        }

        protected override EntitySetConfiguration<RndvCp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCp>("RndvCp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCp> typeConfig)
        {
            //navigate properties
            typeConfig.Ignore(x => x.RndvEqMr);
            // RndvMtMr, like RndvEqMr above, is kept out of the model, so neither relation can be
            // expanded from RndvCp.
            typeConfig.Ignore(x => x.RndvMtMr);
        }
    }
}
