using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Translatable Result Parameters controller for OData endpoint access.
	/// </summary>
	public class RndvRtRtAuController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvQualityConfigModuleOpenFARAuthorizer, RndvRtRtAu>
	{
	}
}
