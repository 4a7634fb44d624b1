using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Partially translatable table for test characteristics (Test Defintions) controller to access a set of quality configuration options at the quality characteristic level for OData endpoint access.
	/// </summary>
	public class RndvRtIpController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvQualityConfigModuleOpenFARAuthorizer, RndvRtIp>
	{
	}
}
