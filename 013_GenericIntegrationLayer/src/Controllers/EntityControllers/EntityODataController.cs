/*
 * Generic base for OData entity controllers that each expose one entity type T. Get checks the
 * license first and the functional access rights second through the authorizer. Only if both pass
 * does it return the IQueryable from the generic entity loader, and EnableQuery then applies OData
 * query options at 50 items per page. The two-parameter variant replaces the default authorizer
 * with an instance of V. Protected helpers read route keys and action parameters, run explicit
 * license and FAR checks, create fresh factories for write actions and build error responses
 * through ResponseCreator.
 */
using System;
using GenericIntegrationLayer.Helpers;
using RALSATO.Common;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using Newtonsoft.Json;
using RnD;
using RnD.BusinessLayer.Interfaces;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.Common.LicenseServer;
using RnD.Model.EF;
using System.Linq;
using System.Web.Http;
using Microsoft.AspNet.OData.Results;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// V must have a public parameterless constructor, or Activator.CreateInstance throws when the
    /// controller is constructed.
    /// </summary>
    public abstract class EntityODataController<V, T> : EntityODataController<T>
        where V : IAuthorizer
    {
        public EntityODataController()
        {
            authorizer = Activator.CreateInstance<V>();
        }
    }

    public abstract class EntityODataController<T> : ODataController
    {
        private IEventAwareObjectFactory _BusinessObjectFactoryForEntityGet;
        /// <summary>
        /// Default check used when no V is given; the constructor of the two-parameter variant
        /// overwrites it.
        /// </summary>
        protected IAuthorizer authorizer = new GrantFARAndLicenseAccess();
        /// <summary>
        /// Created lazily from the request and reused by every check in Get, so one request uses
        /// one factory.
        /// </summary>
        private IEventAwareObjectFactory BusinessObjectFactoryForEntityGet
        {
            get
            {
                if (_BusinessObjectFactoryForEntityGet == null)
                    _BusinessObjectFactoryForEntityGet =
                        BusinessObjectFactoryCreator.Create(this.Request);

                return _BusinessObjectFactoryForEntityGet;
            }
        }

        /// <summary>
        /// Retrieves the records.
        /// </summary>
        /// <returns>The requested records</returns>
        [EnableQuery(PageSize = 50, MaxExpansionDepth = 4)]
        public IHttpActionResult Get()
        {
            // License comes before authorization; a license failure answers through Unauthorized
            // with the authorizer's own license message.
            if (!authorizer.IsLicenseGranted(BusinessObjectFactoryForEntityGet))
                return Unauthorized(authorizer.GetUserLicenseMessage(BusinessObjectFactoryForEntityGet));

            if (!authorizer.IsAuthorized(BusinessObjectFactoryForEntityGet))
                return Unauthorized("The user is not authorized to execute this operation.");

            return Ok(GetInternal(BusinessObjectFactoryForEntityGet));
        }

        protected IQueryable<T> GetInternal(IEventAwareObjectFactory bof)
        {
            // The entity set is looked up by the simple type name, e.g. "RndvDc" for T = RndvDc;
            // the cast throws InvalidCastException if the result is not an IQueryable<T>.
            return (IQueryable<T>)bof.GenericEntityLoader.GetEntities(typeof(T).Name, true);
        }

        protected decimal GetKeyValue(string key)
        {
            // Example: route value "42" gives 42m; a missing key throws ArgumentNullException and
            // "abc" throws InvalidCastException.
            object keyValue = RequestContext.RouteData.Values[key];
            if (keyValue == null)
            {
                throw new ArgumentNullException(key);
            }

            decimal id;
            if (!decimal.TryParse(keyValue.ToString(), out id))
            {
                throw new InvalidCastException(string.Format("{0} is not a decimal", keyValue));
            }

            return id;
        }

        protected int GetIntParam(string name)
        {
            // Reads and parses the body again on each call; a missing name throws
            // KeyNotFoundException and a non-integer value throws FormatException.
            object test = GetActionParameters()[name];
            return System.Int32.Parse(test.ToString());
        }

        protected ODataActionParameters GetActionParameters()
        {
            // Blocks on Result to read the whole body synchronously, then deserializes it as JSON
            // into a name-to-value dictionary.
            var content = Request.Content.ReadAsStringAsync().Result;
            return JsonConvert.DeserializeObject<ODataActionParameters>(content);
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes only the factory created for Get; factories from
            // CreateBusinessObjectFactory are owned by their callers.
            if (_BusinessObjectFactoryForEntityGet != null)
                _BusinessObjectFactoryForEntityGet.Dispose();

            base.Dispose(disposing);
        }

        protected string FARAndLicenseCheck(IEventAwareObjectFactory uow, FunctionalAccessRights.APPLIC a, FunctionalAccessRights.FEATURE f, FunctionalAccessRights.TOPIC t)
        {
            // Returns an empty string when both checks pass, otherwise the first failing message;
            // callers test it with string.IsNullOrEmpty.
            if (!uow.Authorization.TryGrantUserLicense(a, f))
                return uow.Authorization.GetUserLicenseMessage(a);

            if (!uow.Authorization.CheckAuthorization(a, f, t))
                return "The user is not authorized to execute this operation.";

            return string.Empty;
        }

        protected IEventAwareObjectFactory CreateBusinessObjectFactory()
        {
            // Returns a new factory on each call, separate from the one cached for Get; the caller
            // must dispose it.
            return BusinessObjectFactoryCreator.Create(Request);
        }


        protected IHttpActionResult BadRequest(string message)
        {
            return ResponseMessage(ResponseCreator.BadRequest(Request, message, RALSATO.Helpers.ExceptionType.HandledException));
        }

        protected IHttpActionResult BadRequest(System.Web.Http.ModelBinding.ModelStateDictionary modelState)
        {
            // Joins the exception messages (or error messages when no exception is set) of all model errors with ". ".
            string message = string.Join(". ", modelState.Values.SelectMany(e => e.Errors.Select(er => er.Exception != null ? er.Exception.Message : er.ErrorMessage)));
            return BadRequest(message);
        }

        protected IHttpActionResult NotFound(string message)
        {
            return ResponseMessage(ResponseCreator.NotFound(Request, message));
        }

        protected IHttpActionResult Unauthorized(string message)
        {
            return ResponseMessage(ResponseCreator.Unauthorized(Request, message, RALSATO.Helpers.ExceptionType.UnhandledException));
        }
    }
}
