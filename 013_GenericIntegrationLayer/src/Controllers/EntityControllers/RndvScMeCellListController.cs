/*
 * Exposes RndvScMeCellList entities, with all behavior inherited from EntityODataController and no
 * overrides.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellListController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellList>
    {
    }
}
