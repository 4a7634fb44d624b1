using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;
using System.Web.Http;
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Common.Enums;
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// IE Configuration data: Individual Property entity
    /// </summary>
    public class RndvIpController : EntityODataController<RndvGeneralConfigModuleOpenFARAuthorizer, RndvIp>
    {
    }
}
