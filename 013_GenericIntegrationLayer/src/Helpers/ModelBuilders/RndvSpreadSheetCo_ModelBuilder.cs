/*
 * Registers RndvSpreadSheetCo in an OData model under a single decimal ID key. It then passes the
 * same builder to three related builders so their types join the same model. Two collection
 * properties are hidden. No state is shared beyond the builder argument passed down.
 */
using RnD.Model;
using RnD.BusinessLayer;
using System.Collections.Generic;
using System;
using System.Linq.Expressions;
using System.Web;
using Microsoft.AspNet.OData.Routing;
using Microsoft.AspNet.OData;
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Results;
using Microsoft.AspNet.OData.Extensions;
using System.Net.Http;
using RnD.Common;
using System.Net.Http.Headers;
using Ninject;
using RnD.Security;
using LorriVio.Logger;
using RnD.Model.EF;
using System.Data.SqlClient;
using Microsoft.AspNet.OData.Builder;
using Microsoft.AspNet.OData.Formatter;
using Microsoft.OData.Edm;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvSpreadSheetCo_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetCo>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetCo> typeConfig)
		{
			// A single HasKey call gives a simple key, so one entity is addressed as
			// RndvSpreadSheetCo(5).
			typeConfig.HasKey<decimal>((x => x.ID));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetCo> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The entity set name used in request paths and in $metadata for this type.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetCo>("RndvSpreadSheetCo");
		}

		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			// Each related builder gets the same ODataModelBuilder, so its types are added to this
			// model rather than to a separate one. A fresh instance is created for each call.
			new RndvSpreadSheetCoCellValidation_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetCoName_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetCoWs_ModelBuilder().BuildModel(builder);
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetCo> typeConfig)
		{
			// With both collections ignored, the type exposes no navigation to
			// RndvMtCellSpreadSheet or RndvIpIeSpreadSheet, and $expand cannot reach them.
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvMtCellSpreadSheet>>((x => x.RndvMtCellSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvIpIeSpreadSheet>>((x => x.RndvIpIeSpreadSheet));
		}
	}
}
