/*
 * Has no members of its own; every action comes from EntityODataController, closed over RndvRqPl
 * and RndvRqOpenFARAuthorizer. Web API resolves the controller by its class name.
 */
using System.ComponentModel.DataAnnotations;
using System.Net.Http;
using System.Web.Http;
using System.Web.Http.Description;
using RnD.Model.EF;
using RnD.BusinessLayer.Interfaces.Factory;
using RALSATO.Common.Operations;
using RALSATO.Common;
using RALSATO.Helpers.Mappers;
using RnD.Common;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Query.Expressions;
using Microsoft.AspNet.OData.Routing;
using System.Web.Http.ModelBinding;

 namespace GenericIntegrationLayer.Controllers.EntityControllers
{    
    public class RndvRqPlController : EntityODataController<RndvRqOpenFARAuthorizer, RndvRqPl>
    {
    }
}
