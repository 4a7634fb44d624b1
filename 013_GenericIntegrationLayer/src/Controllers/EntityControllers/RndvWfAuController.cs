using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Table for Workflows controller for OData endpoint access.
	/// </summary>
	public class RndvWfAuController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvWfOpenFARAuthorizer, RndvWfAu>
	{
	}
}
