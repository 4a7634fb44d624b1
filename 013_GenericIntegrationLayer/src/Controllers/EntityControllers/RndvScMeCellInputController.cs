/*
 * Exposes RndvScMeCellInput entities purely through the generic EntityODataController base,
 * declaring no members.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellInputController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellInput>
    {
    }
}
