/*
 * Adds the RndvSpSp entity to an OData model. It declares a four-part decimal key and publishes
 * the type as the RndvSpSp entity set. It also removes several properties from the exposed shape.
 * Each override is a ModelBuilderBase hook that gets the builder or type configuration it should
 * change, and the class keeps no state of its own.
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
	public class RndvSpSp_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvSpSp>
	{
		protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpSp> typeConfig)
		{
			// Each HasKey call adds one more property to a composite key, in call order, so one
			// entity is addressed with all four values, e.g.
			// RndvSpSp(SP=1,SP_VERSION=2,CHILD_SP=3,CHILD_SP_VERSION=4).
			typeConfig.HasKey<decimal>((x => x.SP));
			typeConfig.HasKey<decimal>((x => x.SP_VERSION));
			typeConfig.HasKey<decimal>((x => x.CHILD_SP));
			typeConfig.HasKey<decimal>((x => x.CHILD_SP_VERSION));
		}

		protected override EntitySetConfiguration<RnD.Model.EF.RndvSpSp> RegisterEntitySet(ODataModelBuilder builder)
		{
			// The string is the entity set name that clients see in URLs and $metadata, so
			// renaming it changes the resource path.
			return builder.EntitySet<RnD.Model.EF.RndvSpSp>("RndvSpSp");
		}

		protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvSpSp> typeConfig)
		{
			// Ignored properties are left out of the EDM type, so they are not serialized and
			// cannot be used in $select, $filter or $orderby.
			typeConfig.Ignore<decimal>((x => x.CHILD_SP));
			typeConfig.Ignore<decimal>((x => x.CHILD_SP_VERSION));
			typeConfig.Ignore<bool>((x => x.EnableHistory));
			typeConfig.Ignore<decimal>((x => x.TR_SEQ));
			typeConfig.Ignore<decimal>((x => x.EV_SEQ));
			typeConfig.Ignore<string>((x => x.WHAT));
			typeConfig.Ignore<string>((x => x.WHAT_DESCRIPTION));
		}
	}
}
