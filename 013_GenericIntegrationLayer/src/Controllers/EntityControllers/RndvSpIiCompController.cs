/*
 * Serves RndvSpIiComp entities through the generic EntityODataController, with rights checked by
 * RndvSpOpenFARAuthorizer. It declares no actions of its own even though it imports OData routing,
 * so every request is handled by the base class.
 */
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Common.Enums;
using RnD.Model.EF;
using System.Net.Http;
using System.Web.Http;
using RALSATO.Common;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// <see cref="RALSATO.Helpers.FARAuthorizer.RndvSpOpenFARAuthorizer"/>
    /// </summary>
    public class RndvSpIiCompController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpIiComp>
    {
        #region Public

        public RndvSpIiCompController() : base() {  }

        #endregion
    }
}
