#region using directives

using System.Net.Http;
using System.Web.Http;

using Microsoft.AspNet.OData;
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

#endregion

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
	/// <summary>
	/// Represents OData controller class which can be accessed over WebAPI
	/// <remarks>Please use the 'add item' in Visual Studio to generate this code</remarks>
	///	</summary>
	public class RndvScScController : EntityODataController<RndvScOpenFARAuthorizer, RndvScSc>
	{
		/// <summary>
		/// Read and query behaviour come entirely from the generic base; access is checked with
		/// RndvScOpenFARAuthorizer.
		/// </summary>
		public RndvScScController() : base()
		{
		}
	}
}
