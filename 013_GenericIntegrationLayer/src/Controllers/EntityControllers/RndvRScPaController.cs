using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Imain all attributes of a Sample and the values (subpupulations & results) assigned to them  for OData endpoint access.
	/// </summary>
	public class RndvRScPaController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvRqOpenFARAuthorizer, RndvRScPa>
	{
	}
}
