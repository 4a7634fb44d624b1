/*
 * Exposes RndvScMeCellListOutput entities through EntityODataController, paired with
 * RndvScOpenFARAuthorizer, adding no members.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellListOutputController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellListOutput>
    {
    }
}
