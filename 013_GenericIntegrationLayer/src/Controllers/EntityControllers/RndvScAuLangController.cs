using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Controller for Table for Important Samples Textual & Filterable Attributes Translations controller for OData endpoint access.
	/// </summary>
	public class RndvScAuLangController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvScOpenFARAuthorizer, RndvScAuLang>
	{
	}
}
