/*
 * Registers RndvSpreadSheetOpRow in an OData model with a three-part decimal key. It removes the
 * row's reference to its worksheet type and seven cell collections, so the row is exposed as
 * scalar data only. The Ws builder calls this builder with the shared builder, so it is built
 * whenever RndvSpreadSheetOpWs_ModelBuilder runs its related entities.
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
	public class RndvSpreadSheetOpRow_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetOpRow>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpRow> typeConfig)
		{
			// The key order is ID, SS_ID, WS_ID, and all three are required to address one row,
			// e.g. RndvSpreadSheetOpRow(ID=3,SS_ID=1,WS_ID=2).
			typeConfig.HasKey<decimal>((x => x.ID));
			typeConfig.HasKey<decimal>((x => x.SS_ID));
			typeConfig.HasKey<decimal>((x => x.WS_ID));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetOpRow> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The row set name used in request paths.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetOpRow>("RndvSpreadSheetOpRow");
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpRow> typeConfig)
		{
			// The reference typed RndvSpreadSheetOpWs is hidden, so rows do not navigate back to
			// their worksheet type.
			typeConfig.Ignore<RnD.Model.EF.RndvSpreadSheetOpWs>((x => x.RndvSpreadSheetWs));
			// Each of these seven ICollection properties is dropped from the EDM type. None of
			// these cell types can be reached from a row through $expand, and none appears in a
			// row payload. Adding a new cell collection to the entity type without ignoring it
			// here would change what this set exposes.
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvScIiSpreadSheetCell>>((x => x.RndvScIiSpreadSheetCell));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvRqIiSpreadSheetCell>>((x => x.RndvRqIiSpreadSheetCell));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvWsIiSpreadSheetCell>>((x => x.RndvWsIiSpreadSheetCell));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvPlIiSpreadSheetCell>>((x => x.RndvPlIiSpreadSheetCell));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvSpIiSpreadSheetCell>>((x => x.RndvSpIiSpreadSheetCell));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvWfIiSpreadSheetCell>>((x => x.RndvWfIiSpreadSheetCell));
			typeConfig.Ignore<ICollection<RnD.Model.EF.RndvScMeCellSpreadSheetCell>>((x => x.RndvScMeCellSpreadSheetCell));
		}
	}
}
