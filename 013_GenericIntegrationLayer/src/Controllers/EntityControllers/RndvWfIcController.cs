using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Table for Cause types for workflows controller for OData endpoint access.
	/// </summary>
	public class RndvWfIcController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvWfOpenFARAuthorizer, RndvWfIc>
	{
	}
}
