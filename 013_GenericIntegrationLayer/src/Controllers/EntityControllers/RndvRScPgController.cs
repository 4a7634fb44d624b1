using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Samples with Revision Quality Characteristic, Test and Result Parameters with Statistical information of a Sample for OData endpoint access.
	/// </summary>
	public class RndvRScPgController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvRqOpenFARAuthorizer, RndvRScPg>
	{
	}
}
