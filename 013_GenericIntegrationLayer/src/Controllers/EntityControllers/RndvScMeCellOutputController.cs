/*
 * Exposes RndvScMeCellOutput entities, relying entirely on the inherited EntityODataController for
 * request handling.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellOutputController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellOutput>
    {
    }
}
