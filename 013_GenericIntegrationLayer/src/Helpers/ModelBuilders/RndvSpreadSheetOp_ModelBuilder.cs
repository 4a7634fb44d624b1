/*
 * Registers RndvSpreadSheetOp in an OData model under a single decimal ID key and hides seven
 * collection properties. It passes the same builder to the cell validation, name and worksheet
 * builders. The worksheet builder in turn passes it to the column and row builders. Building this
 * class therefore reaches five other builders through BuildRelatedEntities, all sharing one
 * ODataModelBuilder.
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
	public class RndvSpreadSheetOp_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetOp>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOp> typeConfig)
		{
			// The key is the single ID property, e.g. RndvSpreadSheetOp(12).
			typeConfig.HasKey<decimal>((x => x.ID));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetOp> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The entity set name clients use to query spreadsheets.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetOp>("RndvSpreadSheetOp");
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOp> typeConfig)
		{
			// All seven collections are removed from the EDM type. Payloads omit them, and $expand
			// cannot follow them from a spreadsheet. A collection added to the entity type later
			// would be exposed unless it is listed here too.
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvWfIiSpreadSheet>>((x => x.RndvWfIiSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvSpIiSpreadSheet>>((x => x.RndvSpIiSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvPlIiSpreadSheet>>((x => x.RndvPlIiSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvWsIiSpreadSheet>>((x => x.RndvWsIiSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvRqIiSpreadSheet>>((x => x.RndvRqIiSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvScIiSpreadSheet>>((x => x.RndvScIiSpreadSheet));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvScMeCellSpreadSheet>>((x => x.RndvScMeCellSpreadSheet));
		}

		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			// Each child builder receives this builder, so its types join the same model.
			// RndvSpreadSheetOpWs_ModelBuilder goes on to build the column and row types.
			new RndvSpreadSheetOpCellValidation_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetOpName_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetOpWs_ModelBuilder().BuildModel(builder);
		}
	}
}
