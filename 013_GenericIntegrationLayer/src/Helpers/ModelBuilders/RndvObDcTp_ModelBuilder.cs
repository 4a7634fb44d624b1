/*
 * Exposes RndvObDcTp as the OData entity set RndvObDcTp, keyed by DC_TP alone. The string form of
 * OBJECT is published under the name OBJECT in place of the raw property.
 */
using RnD.Common.Enums;
using RnD.Model.EF;
using System;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvObDcTp_ModelBuilder : ModelBuilderBase<RndvObDcTp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvObDcTp> typeConfig)
        {
            typeConfig.HasKey(x => x.DC_TP);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvObDcTp> typeConfig)
        {
			// Ignoring the raw OBJECT first keeps the name free for OBJECT_STR to take.
			typeConfig.Ignore((x => x.OBJECT));
            typeConfig.Property(x => x.OBJECT_STR).Name = "OBJECT";
        }

        protected override EntitySetConfiguration<RndvObDcTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvObDcTp>("RndvObDcTp");
        }
    }
}
