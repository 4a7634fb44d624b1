/*
 * Registers RndvSpreadSheetOpCellValidation in an OData model with a four-part decimal key and its
 * own entity set. It overrides only key and set registration. Property filtering and
 * related-entity building stay as ModelBuilderBase defines them. RndvSpreadSheetOp_ModelBuilder
 * calls this builder with its shared builder.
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
	public class RndvSpreadSheetOpCellValidation_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpreadSheetOpCellValidation>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpreadSheetOpCellValidation> typeConfig)
		{
			// The four HasKey calls build one composite key, e.g.
			// RndvSpreadSheetOpCellValidation(SS_ID=1,WS_ID=2,ROW_ID=3,ID=4). Any single part
			// alone does not identify an entity.
			typeConfig.HasKey<decimal>((x => x.SS_ID));
			typeConfig.HasKey<decimal>((x => x.WS_ID));
			typeConfig.HasKey<decimal>((x => x.ROW_ID));
			typeConfig.HasKey<decimal>((x => x.ID));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpreadSheetOpCellValidation> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The set name clients use to query validations directly.
			return builder.EntitySet<RnD.Model.EF.RndvSpreadSheetOpCellValidation>("RndvSpreadSheetOpCellValidation");
		}
	}
}
