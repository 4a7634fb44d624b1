using GenericIntegrationLayer.Controllers.EntityControllers;
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// This class represents the OData endpoint for the RndvPpSpb.
    /// </summary>
    public class RndvPpSpbController : EntityODataController<RndvGeneralConfigModuleOpenFARAuthorizer, RndvPpSpb>
    {
    }
}
