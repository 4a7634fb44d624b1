using RnD.Model.EF;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// This controller is not authorized by FAR
    /// </summary>
    public class RndvLuController : EntityODataController<RndvLu>
    {
    }
}
