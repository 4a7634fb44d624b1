/*
 * Registers RndvSpreadSheetOpName in an OData model with a key that mixes a decimal and a string.
 * It hides the reference typed RndvSpreadSheetOp. RndvSpreadSheetOp_ModelBuilder invokes it with
 * its own builder, so the type lands in that model.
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
	public class RndvSpreadSheetOpName_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetOpName>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpName> typeConfig)
		{
			// The composite key pairs SS_ID with the string Name. In a URL the string part is
			// quoted, e.g. RndvSpreadSheetOpName(SS_ID=5,Name='Total').
			typeConfig.HasKey<decimal>((x => x.SS_ID));
			typeConfig.HasKey<string>((x => x.Name));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetOpName> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The name clients use in paths and $metadata for this set.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetOpName>("RndvSpreadSheetOpName");
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpName> typeConfig)
		{
			// Ignoring RndvSpreadSheet removes the link from a name to its spreadsheet type. Only
			// SS_ID ties them together in the exposed model.
			typeConfig.Ignore<RnD.Model.EF.RndvSpreadSheetOp>((x => x.RndvSpreadSheet));
		}
	}
}
