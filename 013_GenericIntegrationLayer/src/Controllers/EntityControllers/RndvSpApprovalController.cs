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
	public class RndvSpApprovalController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpApproval>
	{
		/// <summary>
		/// All endpoints are inherited from the base; access goes through RndvSpOpenFARAuthorizer
		/// instead of the sample authorizer.
		/// </summary>
		public RndvSpApprovalController() : base()
		{
		}
	}
}
