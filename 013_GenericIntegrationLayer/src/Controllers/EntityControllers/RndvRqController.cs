/*
 * Serves OData actions on requests (RndvRq): update, create by request type, assign and unassign
 * linked objects, list and change statuses, manage attributes, and initialise formulations. Every
 * action opens a business object factory in a using block and runs a functional-access-right and
 * license check against it. It then hands the work to RndvRqOperations, FWBOperations,
 * NextAvailableStatuses or StatusModifier. Write actions call SaveChanges as their last step
 * inside the block, so any early return (failed check, reported errors, missing attribute) leaves
 * the factory disposed without saving.
 */
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Common.Enums;
using RnD.Common.Interfaces;
using RnD.Model;
using RnD.Model.EF;
using RnD.Security;
using LorriVio.Logger;
using LorriVio.RALSATO.Common;
using LorriVio.RALSATO.Common.Operations;
using System;
using System.Collections.Generic;
using System.Web.Http;
using RALSATO.Common.Models;
using RALSATO.Helpers.FARAuthorizer;
using RALSATO.Models;
using RALSATO.Common;
using RALSATO.Common.Operations;
using System.Linq;
using RALSATO.Helpers.Mappers;
using RnD.BusinessLayer.Interfaces.Model;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// CreateBusinessObjectFactory, FARAndLicenseCheck and GetInternal are not declared in this
    /// class; they come from the generic base, which is typed by the authorizer and the RndvRq
    /// entity.
    /// </summary>
    public class RndvRqController : EntityODataController<RndvRqOpenFARAuthorizer, RndvRq>
    {
        #region Update POST
        /// <summary>
        /// (POST /RndvRq({rq})/Update)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/Update")]
        public IHttpActionResult Update([FromODataUri] int RQ, Delta<UpdateRqArguments> arguments)
        {
            // Validation runs before any factory is created, so an invalid body never reaches the
            // data layer.
            if (!ModelState.IsValid)
                return BadRequest(ModelState);

            // The factory is disposed when the block ends; pending changes persist only if
            // SaveChanges is reached inside it.
            using (var ibof = CreateBusinessObjectFactory())
            {
                // A null or empty message means access and license are granted; any other text
                // becomes the body of the 401 response.
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var rndvRqOp = new RndvRqOperations();
                // The request is loaded by the key from the route before the client's changes are
                // applied to it.
                var rq = rndvRqOp.GetRequest(ibof, RQ);
                // Delta carries only the properties the client actually sent, so Update receives a
                // partial set of values rather than a full object.
                rndvRqOp.Update(ibof, rq, arguments);
                // Saving comes after the update so both the load and the change share one unit of
                // work.
                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }
        #endregion

        /// <summary>
        /// (POST /CreateRequestByRequestTypeId)
        /// </summary>
        [HttpPost]
        [ODataRoute("CreateRequestByRequestTypeId")]
        public IHttpActionResult CreateRequestByRequestTypeId(CreateRequestByIdArgument argument)
        {
            if (!ModelState.IsValid)
            {
                // Unlike Update, the validation errors are passed through GetValidationErrors
                // before being returned.
                return BadRequest(ModelState.GetValidationErrors());
            }

            // This placeholder is replaced by the response built from the created request.
            RequestResponse result = new RequestResponse();

            using (var ibof = CreateBusinessObjectFactory())
            {
                // Creation needs the CREATE_REQUEST topic, not the UPDATE_REQUEST topic used by
                // Update.
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.CREATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var op = new RndvRqOperations();
                // ID is nullable; .Value relies on validation having required it, and throws if it
                // is still null.
                var request = op.Create(ibof, argument.ID.Value, argument.RQ_VALUE, argument.DESCRIPTION);

                // The response is built from the in-memory request before SaveChanges runs.
                result = op.GetRequestResponse(request);

                ibof.SaveChanges();
            }
            return Ok(result);
        }

        /// <summary>
        /// (POST /CreateRequestByRequestTypeShortDescription)
        /// </summary>
        [HttpPost]
        [ODataRoute("CreateRequestByRequestTypeShortDescription")]
        public IHttpActionResult CreateRequestByRequestTypeShortDescription(CreateRequestByShortDescArgument argument)
        {
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }

            RequestResponse result = new RequestResponse();

            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.CREATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var op = new RndvRqOperations();
                // Same flow as creation by id, but the request type is identified by its short
                // description.
                var request = op.Create(ibof, argument.SHORT_DESC, argument.RQ_VALUE, argument.DESCRIPTION);

                result = op.GetRequestResponse(request);

                ibof.SaveChanges();
            }
            return Ok(result);
        }

        #region Assign to Request

        /// <summary>
        /// (POST /RndvRq({rq})/AssignRequest)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/AssignRequest")]
        public IHttpActionResult AssignRequest([FromODataUri] Decimal RQ, EntityKeyArgument argument)
        {
            // A missing body leaves the argument null; this check comes before ModelState so that
            // case gets its own message.
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // Linking another request to this one; problems are collected in the result DTO
                // rather than thrown.
                AssignObjectsResultDTO result = new RndvRqOperations().AssignObjectToRequest(ibof, RQ, ObjectType.Request, argument.ID.Value);

                // Returning here skips SaveChanges, so nothing from a failed assignment is
                // persisted.
                if (result.HasErrors)
                {
                    // Errors are joined with ". ", e.g. ["A", "B"] becomes "A. B".
                    return BadRequest(String.Join(". ", result.Errors));
                }

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/AssignSample)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/AssignSample")]
        public IHttpActionResult AssignSample([FromODataUri] Decimal RQ, EntityKeyArgument argument)
        {
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // Same assignment path as for requests, with the object type set to Sample.
                AssignObjectsResultDTO result = new RndvRqOperations().AssignObjectToRequest(ibof, RQ, ObjectType.Sample, argument.ID.Value);
                if (result.HasErrors)
                {
                    // Here errors are joined with "." and no space, e.g. ["A", "B"] becomes "A.B".
                    return BadRequest(String.Join(".", result.Errors));
                }

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/AssignSpecification)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/AssignSpecification")]
        public IHttpActionResult AssignSpecification([FromODataUri] Decimal RQ, EntityKeyVersionArgument argument)
        {
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // A specification is identified by both ID and VERSION; both are nullable and read
                // with .Value.
                AssignObjectsResultDTO result = new RndvRqOperations().AssignObjectToRequest(ibof, RQ, ObjectType.Specification, argument.ID.Value, argument.VERSION.Value);
                if (result.HasErrors)
                {
                    // Errors are joined with "." and no space, as in AssignSample.
                    return BadRequest(String.Join(".", result.Errors));
                }

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/AssignPhantomSpecification)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/AssignPhantomSpecification")]
        public IHttpActionResult AssignPhantomSpecification([FromODataUri] Decimal RQ, EntityKeyArgument argument)
        {
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // Phantom specifications go through their own operation and are keyed by ID alone,
                // without a version.
                AssignObjectsResultDTO result = new RndvRqOperations().AssignPhantomSpecification(ibof, RQ, argument.ID.Value);
                
                if (result.HasErrors)
                {
                    // Errors are joined with ". ", as in AssignRequest.
                    return BadRequest(String.Join(". ", result.Errors));
                }

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/UnassignRequest)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/UnassignRequest")]
        public IHttpActionResult UnassignRequest([FromODataUri] Decimal RQ, EntityKeyArgument argument)
        {
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // No result is returned or checked; once the call returns, the change is saved.
                new RndvRqOperations().UnassignObjectFromRequest(ibof, RQ, ObjectType.Request, argument.ID.Value);

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/UnassignSample)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/UnassignSample")]
        public IHttpActionResult UnassignSample([FromODataUri] Decimal RQ, EntityKeyArgument argument)
        {
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // Removes a sample link; only the sample ID is needed.
                new RndvRqOperations().UnassignObjectFromRequest(ibof, RQ, ObjectType.Sample, argument.ID.Value);

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/UnassignSpecification)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/UnassignSpecification")]
        public IHttpActionResult UnassignSpecification([FromODataUri] Decimal RQ, EntityKeyVersionArgument argument)
        {
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.ASSIGN_OBJECT_TO_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // The version is part of the key, so only the given ID and version pair is
                // unlinked.
                new RndvRqOperations().UnassignObjectFromRequest(ibof, RQ, ObjectType.Specification, argument.ID.Value, argument.VERSION.Value);

                ibof.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        #endregion

        #region Status
        /// <summary>
        /// Read-only action: it lists the statuses the request can move to and never calls
        /// SaveChanges.
        /// </summary>
        [HttpGet]
        [ODataRoute("RndvRq({rq})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses([FromODataUri] decimal RQ)
        {

            // A key of 0 counts as missing; this throws an exception instead of returning a
            // BadRequest result.
            if (RQ == 0)
            {
                throw new Exception("Some parameters might be missing, this action must have ");
            }

            List<StatusTransitionDTO> statuses;

            using (var ibof = CreateBusinessObjectFactory())
            {
                // Listing statuses requires the CHANGE_STATUS topic.
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.CHANGE_STATUS);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // The request is found through the base query; FirstOrDefault yields null when no
                // request matches, and that null is passed on.
                var request = GetInternal(ibof)
                    .FirstOrDefault(x => x.RQ == RQ);

                // The list is built while the factory is open, so mapping it after disposal works
                // on in-memory data.
                statuses = new NextAvailableStatuses().GetNextAvailableStatuses(ibof, request);
            }

            return Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(statuses));
        }

        [HttpPost]
        [ODataRoute("RndvRq({rq})/ChangeStatus")]
        public IHttpActionResult ChangeStatus([FromODataUri] decimal RQ, NextStatus nextStatus)
        {

            // The key, the body and its target status must all be present; otherwise an exception
            // is thrown.
            if (RQ == 0 || nextStatus == null || nextStatus.StatusTo == null)
            {
                throw new Exception("Some parameters might be missing, this action must have ");
            }

            using (var ibof = CreateBusinessObjectFactory())
            {
                // Changing the status is checked against UPDATE_REQUEST, while listing statuses
                // checks CHANGE_STATUS.
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var request = GetInternal(ibof)
                    .FirstOrDefault(x => x.RQ == RQ);

                // The target status is converted to decimal before being passed on, together with
                // the client's comment.
                new StatusModifier().ChangeStatus(ibof, request, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);

                ibof.SaveChanges();
            }

            return Ok("Status change succeeded");
        }
        #endregion

        #region Attribute methods
        
        /// <summary>
        /// (POST /RndvRq({rq})/AddAttribute)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri]decimal RQ, NewAttribute newAttribute)
        {
            // Declared outside the using block so it can still be returned after the factory is
            // disposed.
            NewAttributeResult result = default;

            using (var ibof = CreateBusinessObjectFactory())
            {
                // Each attribute action checks the UPDATE_REQUEST topic.
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var rndvRqOp = new RndvRqOperations();

                // Adding an attribute has no null or ModelState check; the body goes straight to
                // the operation.
                result = rndvRqOp.AddAttributeToRequest(ibof, RQ, newAttribute);

                ibof.SaveChanges();
            }

            return Ok(result);
        }

        /// <summary>
        /// (POST /RndvRq({rq})/UpdateAttribute)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri]decimal RQ, AttributeValue attribute)
        {
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var rndvRqOp = new RndvRqOperations();
                // false means no matching attribute was found on the request.
                var success = rndvRqOp.UpdateRequestAttribute(ibof, RQ, attribute);
                
                // The 400 is returned before SaveChanges, so nothing is written.
                if (!success) 
                    return BadRequest("The attribute was not found!");

                ibof.SaveChanges();
            }
            return Ok("Update succeeded");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/RemoveAttribute)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal RQ, AttributeToRemove attribute)
        {
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                var rndvRqOp = new RndvRqOperations();
                // As with updating, false means the attribute to remove was not found.
                var success = rndvRqOp.RemoveRequestAttribute(ibof, RQ, attribute);
                
                // Returning here skips SaveChanges, so nothing is written.
                if (!success) 
                    return BadRequest("The attribute was not found!");

                ibof.SaveChanges();
            }
            return Ok("Attribute removed successfully");
        }
        #endregion

        #region Formulation
        /// <summary>
        /// (POST /RndvRq({rq})/InitFormulation)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/InitFormulation")]
        public IHttpActionResult InitFormulation([FromODataUri] Decimal RQ, FWBInitializationArgument arguments)
        {
            // Same null-then-ModelState order as the assignment actions.
            if (arguments == null)
            {
                return BadRequest("Missing arguments!");
            }
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState.GetValidationErrors());
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                // Two rights are required: updating the request, and then formulation
                // initialisation on specifications.
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // This runs only after the first check passes; whichever check fails first
                // supplies the 401 message.
                var farCheckMessage2 = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.SPEC, FunctionalAccessRights.TOPIC.INITIALIZE_FORMUALTION);
                if (!String.IsNullOrEmpty(farCheckMessage2))
                    return Unauthorized(farCheckMessage2);

                var fwbOps = new FWBOperations();
                // The formulation is built for the request in the route, using the given
                // arguments.
                fwbOps.InitFormulation(ibof, RQ, arguments);

                ibof.SaveChanges();
            }

            return Ok("Formulation was initialized successfully.");
        }

        /// <summary>
        /// (POST /RndvRq({rq})/UpdateFWBMaterials)
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRq({rq})/UpdateFWBMaterials")]
        public IHttpActionResult UpdateFWBMaterials([FromODataUri] Decimal RQ, UpdateFWBMaterialsArgument arguments)
        {
            // Only a null check is done here; unlike InitFormulation, ModelState is not checked.
            if (arguments == null)
            {
                return BadRequest("Missing arguments!");
            }
            using (var ibof = CreateBusinessObjectFactory())
            {
                var farCheckMessage = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.REQUEST, FunctionalAccessRights.TOPIC.UPDATE_REQUEST);
                if (!String.IsNullOrEmpty(farCheckMessage))
                    return Unauthorized(farCheckMessage);

                // Updating materials needs the same formulation-initialisation right as
                // InitFormulation.
                var farCheckMessage2 = FARAndLicenseCheck(ibof, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.SPEC, FunctionalAccessRights.TOPIC.INITIALIZE_FORMUALTION);
                if (!String.IsNullOrEmpty(farCheckMessage2))
                    return Unauthorized(farCheckMessage2);

                FWBOperations fwbOps = new FWBOperations();
                // Materials are changed on the request's formulation and saved together in the
                // next step.
                fwbOps.UpdateFWBMaterials(ibof, RQ, arguments);

                ibof.SaveChanges();
            }

            return Ok("FWB Materials update succeeded");
        }
        #endregion

    }
}
