using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Translatable Cause types for Sample controller for OData endpoint access.
	/// </summary>
	public class RndvScIcAuController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvScOpenFARAuthorizer, RndvScIcAu>
	{
	}
}
