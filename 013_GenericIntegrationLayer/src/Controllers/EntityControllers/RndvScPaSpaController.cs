/*
 * Exposes RndvScPaSpa entities through the generic OData controller with the
 * RndvScOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScPaSpaController : EntityODataController<RndvScOpenFARAuthorizer, RndvScPaSpa>
    {
    }
}
