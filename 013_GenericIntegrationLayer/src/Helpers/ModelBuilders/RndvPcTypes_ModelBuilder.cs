/*
 * Registers RndvPcTypes as the OData entity set RndvPcTypes keyed by ID.
 */
using RnD.Model.EF;
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPcTypes_ModelBuilder : ModelBuilderBase<RndvPcTypes>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPcTypes> typeConfig)
        {
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvPcTypes> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPcTypes>("RndvPcTypes");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPcTypes> typeConfig)
        {
            // RndvFmMatPrice is kept out of the entity type, and no builder for it is run from
            // here, so clients cannot reach it through RndvPcTypes.
            typeConfig.Ignore((x => x.RndvFmMatPrice));
        }
    }
}
