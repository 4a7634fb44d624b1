using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Jmain all attributes of a Sample and values assigned to them  for OData endpoint access.
	/// </summary>
	public class RndvRScPaSpbController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvRqOpenFARAuthorizer, RndvRScPaSpb>
	{
	}
}
