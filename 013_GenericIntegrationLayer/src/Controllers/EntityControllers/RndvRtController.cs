using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Table for Test Characteristics (Test Defintions) controller to access a set of quality configuration options at the quality characteristic level for OData endpoint access.
	/// </summary>
	public class RndvRtController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvQualityConfigModuleOpenFARAuthorizer, RndvRt>
	{
	}
}
