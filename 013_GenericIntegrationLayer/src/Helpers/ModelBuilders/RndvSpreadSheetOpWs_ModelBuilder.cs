/*
 * Registers RndvSpreadSheetOpWs in an OData model with a two-part decimal key. It then passes the
 * same builder to the column and row builders, so all three types end up in one model. The
 * reference typed RndvSpreadSheetOp is hidden. RndvSpreadSheetOp_ModelBuilder builds this class as
 * one of its related entities.
 */
using RnD.Model;
using RnD.BusinessLayer;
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
	public class RndvSpreadSheetOpWs_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetOpWs>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpWs> typeConfig)
		{
			// The composite key is ID then SS_ID, e.g. RndvSpreadSheetOpWs(ID=2,SS_ID=1).
			typeConfig.HasKey<decimal>((x => x.ID));
			typeConfig.HasKey<decimal>((x => x.SS_ID));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetOpWs> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The worksheet set name clients query.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetOpWs>("RndvSpreadSheetOpWs");
		}

		protected override void BuildRelatedEntities(ODataModelBuilder builder)
		{
			// Both child builders get the same builder instance, so column and row types are
			// registered in this model and not in a separate one.
			new RndvSpreadSheetOpColumn_ModelBuilder().BuildModel(builder);
			new RndvSpreadSheetOpRow_ModelBuilder().BuildModel(builder);
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpWs> typeConfig)
		{
			// Hiding the reference typed RndvSpreadSheetOp leaves the worksheet without navigation
			// to its spreadsheet type. SS_ID links them instead.
			typeConfig.Ignore<RnD.Model.EF.RndvSpreadSheetOp>((x => x.RndvSpreadSheet));
		}
	}
}
