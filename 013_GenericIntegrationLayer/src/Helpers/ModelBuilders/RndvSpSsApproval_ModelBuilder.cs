/*
 * Adds RndvSpSsApproval to an OData model as its own entity set with a four-part decimal key. It
 * hides the fields listed below, including two typed members. The overrides only change the type
 * configuration or builder passed to them, and the class holds no fields.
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
	public class RndvSpSsApproval_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpSsApproval>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpSsApproval> typeConfig)
		{
			// Four HasKey calls form one composite key, so a single row needs all four parts, e.g.
			// RndvSpSsApproval(SP=10,SP_VERSION=1,SS=2,SEQ=3).
			typeConfig.HasKey<decimal>((x => x.SP));
			typeConfig.HasKey<decimal>((x => x.SP_VERSION));
			typeConfig.HasKey<decimal>((x => x.SS));
			typeConfig.HasKey<decimal>((x => x.SEQ));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpSsApproval> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The set name here becomes the path segment clients query, so it must stay in step
			// with whatever routes requests for this type.
			return builder.EntitySet<RnD.Model.EF.RndvSpSsApproval>("RndvSpSsApproval");
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpSsApproval> typeConfig)
		{
			// These scalar fields are removed from the EDM type, so responses omit them and query
			// options cannot name them.
			typeConfig.Ignore<bool>((x => x.EnableHistory));
			typeConfig.Ignore<decimal>((x => x.TR_SEQ));
			typeConfig.Ignore<decimal>((x => x.EV_SEQ));
			typeConfig.Ignore<string>((x => x.WHAT));
			typeConfig.Ignore<string>((x => x.WHAT_DESCRIPTION));
			// The interface-typed AuditableEntity and the RndvSp reference are also dropped, so
			// this set exposes no navigation to RndvSp.
			typeConfig.Ignore<RnD.Common.History.IAuditable>((x => x.AuditableEntity));
			typeConfig.Ignore<RnD.Model.EF.RndvSp>((x => x.RndvSp));
		}
	}
}
