using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Translatable Unit of Measurement strings controller for OData endpoint access.
	/// </summary>
	public class RndvRtIpAuController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvQualityConfigModuleOpenFARAuthorizer, RndvRtIpAu>
	{
	}
}
