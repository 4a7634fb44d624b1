using System.Web.Http;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// LC Configuration data: RnD Service provider entity
    /// </summary>
    public class RndvLcController : EntityODataController<RndvLcOpenFARAuthorizer, RndvLc>
    {
    }
}
