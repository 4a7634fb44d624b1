/*
 * Registers RndvSpreadSheetOpColumn in an OData model with a three-part decimal key and hides its
 * reference typed RndvSpreadSheetOpWs. The Ws builder builds it as a related entity, passing down
 * the same builder, so the column type joins that model.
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
	public class RndvSpreadSheetOpColumn_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetOpColumn>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpColumn> typeConfig)
		{
			// The key is ID plus SS_ID plus WS_ID in this order, so an address needs all three,
			// e.g. RndvSpreadSheetOpColumn(ID=7,SS_ID=1,WS_ID=2).
			typeConfig.HasKey<decimal>((x => x.ID));
			typeConfig.HasKey<decimal>((x => x.SS_ID));
			typeConfig.HasKey<decimal>((x => x.WS_ID));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetOpColumn> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The name is the path segment and $metadata set name for columns.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetOpColumn>("RndvSpreadSheetOpColumn");
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpColumn> typeConfig)
		{
			// Dropping the Ws reference means a column carries no navigation back to its worksheet
			// type. Clients link the two through the SS_ID and WS_ID key values instead.
			typeConfig.Ignore<RnD.Model.EF.RndvSpreadSheetOpWs>((x => x.RndvSpreadSheetWs));
		}
	}
}
