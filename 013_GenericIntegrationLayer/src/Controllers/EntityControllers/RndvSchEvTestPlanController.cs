using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Table for Test selected at Schedule Plan Event level & the queue order of the test in the schedule plan event controller for OData endpoint access.
	/// </summary>
	public class RndvSchEvTestPlanController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvSchOpenFARAuthorizer, RndvSchEvTestPlan>
	{
	}
}
