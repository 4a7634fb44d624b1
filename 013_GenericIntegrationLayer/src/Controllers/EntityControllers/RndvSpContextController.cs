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
	public class RndvSpContextController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpContext>
	{
		/// <summary>
		/// All behaviour is inherited from the base; RndvSpContext records are checked with
		/// RndvSpOpenFARAuthorizer.
		/// </summary>
		public RndvSpContextController() : base()
		{
		}
	}
}
