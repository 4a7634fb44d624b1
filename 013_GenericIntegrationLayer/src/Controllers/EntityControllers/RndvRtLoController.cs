using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Quality Characteristic setting where quality characteristic can be assigned to multiple quality configuration options for OData endpoint access.
	/// </summary>
	public class RndvRtLoController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvQualityConfigModuleOpenFARAuthorizer, RndvRtLo>
	{
	}
}
