/*
 * Exposes RndvSs entities through the one-argument generic base, which takes no authorizer type.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSsController : EntityODataController<RnD.Model.EF.RndvSs>
    {
	}

}
