/*
 * Declares the OData controller for RndvStypeApproval entities with no members of its own, so all
 * of its behaviour comes from EntityODataController, given
 * RndvQualityConfigModuleOpenFARAuthorizer as its first type argument.
 */
#pragma warning disable
using System.Net.Http;
using System.Web.Http;
using System.Web;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Extensions;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Routing;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using Newtonsoft.Json.Converters;
using RALSATO.Helpers.FARAuthorizer;
using GenericIntegrationLayer.Controllers.EntityControllers;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers
{
	public class RndvStypeApprovalController : EntityODataController<RndvQualityConfigModuleOpenFARAuthorizer, RnD.Model.EF.RndvStypeApproval>
	{
	}
}
#pragma warning restore
