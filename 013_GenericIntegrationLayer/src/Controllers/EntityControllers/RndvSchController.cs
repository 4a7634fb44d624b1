using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Table for Schedule Plan controller for OData endpoint access.
	/// </summary>
	public class RndvSchController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvSchOpenFARAuthorizer, RndvSch>
	{
	}
}
