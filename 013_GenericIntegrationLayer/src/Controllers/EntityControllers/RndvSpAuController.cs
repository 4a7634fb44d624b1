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
	public class RndvSpAuController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpAu>
	{
		/// <summary>
		/// Nothing is overridden, so the base controller serves RndvSpAu under the
		/// RndvSpOpenFARAuthorizer rules.
		/// </summary>
		public RndvSpAuController() : base()
		{
		}
	}
}
