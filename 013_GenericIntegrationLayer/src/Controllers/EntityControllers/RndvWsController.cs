using System.Net.Http;
using Ninject;
using RALSATO.Helpers;
using RALSATO.Helpers.FARAuthorizer;
using System.Web.Http;
using RnD.Model.EF;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Common;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Rnd Work Specifications
    public class RndvWsController : EntityODataController<RndvWsOpenFARAuthorizer, RndvWs>
    {
    }
}
