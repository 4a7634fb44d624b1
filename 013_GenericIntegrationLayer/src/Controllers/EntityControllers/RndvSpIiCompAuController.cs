/*
 * Serves RndvSpIiCompAu entities through the generic EntityODataController, with access decided by
 * RndvSpOpenFARAuthorizer. It adds no actions or overrides, so all of its behaviour comes from the
 * base class.
 */
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Query;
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
    public class RndvSpIiCompAuController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpIiCompAu>
    {
        #region Public

        public RndvSpIiCompAuController() : base() {  }

        #endregion
    }
}
