/*
 * Exposes OData actions on specifications keyed by an SP number and a version: create, copy, new
 * version, update, attribute and access-right editing, status changes and BOM explosion. Each
 * action checks its input, opens a business object factory in a using block, and runs
 * FARAndLicenseCheck with the topic for that action. It then hands the work to an operations class
 * such as RndvSpOperations, StatusModifier or BomExplosionOperations. Every action except
 * GetNextAvailableStatuses calls SaveChanges before the factory is disposed. An early return
 * inside the using block skips SaveChanges, so the controller commits nothing on that path.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Http;
using System.Web.Http.Results;
using RALSATO.Common.Models;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Routing;
using RnD.Model;
using RnD.Model.EF;
using GenericIntegrationLayer.Helpers;
using RALSATO.Common.Operations;
using RnD.Common;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// Bound to the RndvSpOpenFARAuthorizer and the RndvSp entity through the generic base, which
    /// also supplies CreateBusinessObjectFactory, FARAndLicenseCheck and GetInternal.
    /// </summary>
    public class RndvSpController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvSpOpenFARAuthorizer, RndvSp>
    {
        #region INTERFACE

        [HttpPost]
        [ODataRoute("CreateSpecification")]
        public IHttpActionResult CreateSpecification(CreateSpecificationArguments arguments)
        {
            // Web API binds a missing or unreadable body to null while ModelState can still be
            // valid, so null is checked first and separately.
            if (arguments == null)
            {
                return BadRequest("Missing arguments!");
            }

            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            SpecificationResponse response = new SpecificationResponse();

            using (var boFactory = CreateBusinessObjectFactory())
            {
                // A null or empty string means access and license are granted; any other text is
                // the refusal reason sent back with 401.
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.CREATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var specOp = new RndvSpOperations();
                // The new specification is created in the factory, and the response is built from
                // that object before SaveChanges commits the work.
                ISpecification newSpec = specOp.Create(boFactory, arguments);
                response = specOp.GetSpecificationResponse(newSpec);

                // SaveChanges runs inside the using block so it uses the factory before disposal;
                // the Ok result is returned after the block closes.
                boFactory.SaveChanges();
            }

            return Ok(response);
        }


        /// <summary>
        /// The route keys {sp} and {version} identify the source specification and are bound to SP
        /// and VERSION by FromODataUri.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvSp({sp},{version})/Copy")]
        public IHttpActionResult Copy([FromODataUri] decimal SP, [FromODataUri] decimal VERSION, CopySpecificationArguments arguments)
        {
            if (arguments == null)
            {
                return BadRequest("Missing arguments!");
            }

            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            SpecificationResponse response = new SpecificationResponse();

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.COPY_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var specOp = new RndvSpOperations();
                ISpecification newSpec = specOp.Copy(boFactory, SP, VERSION, arguments);
                response = specOp.GetSpecificationResponse(newSpec);

                boFactory.SaveChanges();
            }

            return Ok(response);
        }


        /// <summary>
        /// No body is read here, so the ModelState check covers only the two key values from the
        /// URI.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvSp({sp},{version})/CreateNewVersion")]
        public IHttpActionResult CreateNewVersion([FromODataUri] decimal SP, [FromODataUri] decimal VERSION)
        {
            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            SpecificationResponse response = new SpecificationResponse();

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.CREATE_NEW_VERSION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var specOp = new RndvSpOperations();
                ISpecification newSpec = specOp.CreateNewVersion(boFactory, SP, VERSION);
                response = specOp.GetSpecificationResponse(newSpec);

                boFactory.SaveChanges();
            }

            return Ok(response);
        }

        /// <summary>
        /// Delta carries only the properties present in the request body, so Update can apply a
        /// partial change to the found specification.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvSp({sp},{sp_version})/Update")]
        public IHttpActionResult Update([FromODataUri] decimal SP, [FromODataUri] decimal sp_version, Delta<UpdateSpArguments> arguments)
        {
            if (!ModelState.IsValid)
            {
                // Unlike the other actions, this returns the ModelState object itself rather than
                // the text from ValidationHelpers.
                return BadRequest(ModelState);
            }

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var rndvSpOperations = new RndvSpOperations();
                RnD.Model.ISpecification spec = rndvSpOperations.GetSpecification(boFactory, SP, sp_version);

                // A missing specification ends with 404 before Update or SaveChanges run.
                if (spec == null)
                    return NotFound("Specification can not be found.");

                rndvSpOperations.Update(boFactory, spec, arguments);

                boFactory.SaveChanges();
            }
            return Ok("Update succeeded");
        }

        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, NewAttribute newAttribute)
        {
            // Declared outside the using block so the result can still be returned after the
            // factory is disposed.
            NewAttributeResult attribute = null;
            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var rndvSpOperations = new RndvSpOperations();
                attribute = rndvSpOperations.AddAttributeToSpecification(boFactory, SP, SP_VERSION, newAttribute);
                boFactory.SaveChanges();
            }

            return Ok(attribute);
        }

        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, AttributeValue attribute)
        {
            bool result;

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var rndvSpOperations = new RndvSpOperations();
                // A false result means the operations class did not find the attribute on this
                // specification.
                result = rndvSpOperations.UpdateSpecAttribute(boFactory, SP, SP_VERSION, attribute);
                
                // Returning here skips SaveChanges, so the controller commits nothing for a failed
                // update.
                if (!result)
                    return BadRequest("The attribute was not found!");

                boFactory.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, AttributeToRemove attribute)
        {
            bool result;

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var rndvSpOperations = new RndvSpOperations();
                result = rndvSpOperations.RemoveSpecAttribute(boFactory, SP, SP_VERSION, attribute);

                // Same rule as UpdateAttribute: false yields 400 and nothing is saved.
                if (!result)
                    return BadRequest("The attribute was not found!");

                boFactory.SaveChanges();
            }

            return Ok("Attribute removed successfully");
        }

        [HttpGet]
        [ODataRoute("RndvSp({sp}, {sp_version})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION)
        {
             
            // A zero for either key is rejected by throwing, which Web API turns into an error
            // response rather than a 400.
            if (SP == 0 || SP_VERSION == 0)
                throw new Exception($"Some parameters might be missing, this action must have ");

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.GET_NEXT_AVAILABLE_STATUSES);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                // Filters GetInternal by both key parts and takes the first match, or null when
                // none matches.
                var rndvSp = GetInternal(boFactory)
                       .FirstOrDefault(x => x.SP == SP && x.SP_VERSION == SP_VERSION);

                // The transitions come from the specification's current state as read through the
                // factory.
                List<RnD.BusinessLayer.Interfaces.Model.StatusTransitionDTO> availableStatuses =
                    new NextAvailableStatuses().GetNextAvailableStatuses(boFactory, rndvSp);

               // This is a read-only action, so no SaveChanges is called before the mapped list is
               // returned.
               return Ok(RALSATO.Helpers.Mappers.CustomMapper.MapStatusTransitionDtosToNextStatuses(availableStatuses));
            }
        }

        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/ChangeStatus")]
        public IHttpActionResult ChangeStatus([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, RALSATO.Models.NextStatus nextStatus  )
        {
            // StatusTo must be present because it is converted to the decimal status value that
            // ChangeStatus takes.
            if (SP == 0 || SP_VERSION == 0 || nextStatus == null || nextStatus.StatusTo == null)
                throw new Exception($"Some parameters might be missing, this action must have ");

            using (var boFactory = CreateBusinessObjectFactory())
            {
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                var statusModifier = new StatusModifier();
                // The specification is looked up by both key parts through GetInternal, just as in
                // GetNextAvailableStatuses.
                statusModifier.ChangeStatus(boFactory, GetInternal(boFactory).FirstOrDefault(x => x.SP == SP && x.SP_VERSION == SP_VERSION), Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);
                boFactory.SaveChanges();
                // Returned inside the using block, after SaveChanges has committed the status
                // change.
                return Ok("Status change succeeded");
            }
        }

        /// <summary>
        /// Unlike the entity-bound actions, the SP and version come from the body argument rather
        /// than the route.
        /// </summary>
        [HttpPost]
        [ODataRoute("BomExplosion")]
        public IHttpActionResult BomExplosion(BomExplosionArgument argument)
        {
            // A null argument or a zero key throws before any factory is opened.
            if (argument == null || argument.SP == 0 || argument.SP_VERSION == 0)
                throw new Exception($"Some parameters might be missing, this action must have ");

            BomExplosionResultArgument bomExplosionResult = new BomExplosionResultArgument();

            using (var boFactory = CreateBusinessObjectFactory())
            {
                // This action uses the UPDATE_SPECIFICATION topic, so callers need update rights
                // on specifications.
                string db_error =
                    FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                if (!string.IsNullOrEmpty(db_error))
                    return Unauthorized(db_error);

                BomExplosionOperations bomExplosionOperations = new BomExplosionOperations();

                bomExplosionResult = bomExplosionOperations.BomExplosion(boFactory, argument);

                // SaveChanges commits whatever the explosion queued in the factory before the
                // result is returned.
                boFactory.SaveChanges();
            }

            return Ok(bomExplosionResult);
        }

        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/AddAccessRight")]
        public IHttpActionResult AddAccessRight([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, AccessRightArguments newAccessRight)
        {
            // A zero key gets a 400 here, while the status and BOM actions throw for the same
            // input.
            if (SP == 0 || SP_VERSION == 0  )
                return BadRequest("Some parameters might be missing, this action must have ");

            // The try covers the factory, the access check, the operation and SaveChanges, so any
            // exception from them becomes a 400 carrying its message.
            try
            {
                using (var boFactory = CreateBusinessObjectFactory())
                {
                    string db_error =
                        FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                    if (!string.IsNullOrEmpty(db_error))
                        return Unauthorized(db_error);

                    var spOp = new RndvSpOperations();

                    // The new right is added to the specification named by the URI keys; failures
                    // surface through the catch below.
                    spOp.AddAccesRight(boFactory, SP, SP_VERSION, newAccessRight);

                    boFactory.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                // Handle any exceptions that occur during save  
                return BadRequest($"An error occurred: {ex.Message}");
            }

            return Ok("The Access Right was added successfully");
        }

        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/RemoveAccessRight")]
        public IHttpActionResult RemoveAccessRight([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, AccessRightArgumentsBase accessRight)
        {
            // Same key rule and exception-to-400 handling as AddAccessRight.
            if (SP == 0 || SP_VERSION == 0 )
                return BadRequest("Some parameters might be missing, this action must have ");

            try
            {
                using (var boFactory = CreateBusinessObjectFactory())
                {
                    string db_error =
                        FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                    if (!string.IsNullOrEmpty(db_error))
                        return Unauthorized(db_error);

                    var spOp = new RndvSpOperations();

                    // The body's type, AccessRightArgumentsBase, is the same base that add and
                    // update use, and it identifies the right to remove.
                    spOp.RemoveAccesRight(boFactory, SP, SP_VERSION, accessRight);

                    boFactory.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                // Handle any exceptions that occur during save  
                return BadRequest($"An error occurred: {ex.Message}");
            }

            return Ok("Access Right removed successfully");
        }
        /// <summary>
        /// Follows the same pattern as AddAccessRight, but UpdateAccesRight changes an existing
        /// right instead of adding one.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvSp({sp}, {sp_version})/UpdateAccessRight")]
        public IHttpActionResult UpdateAccessRight([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, AccessRightArguments accessRight)
        {
            if (SP == 0 || SP_VERSION == 0 )
                return BadRequest("Some parameters might be missing, this action must have ");

            try
            {
                using (var boFactory = CreateBusinessObjectFactory())
                {
                    string db_error =
                        FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.RALSATO, FunctionalAccessRights.FEATURE.SPECIFICATION, FunctionalAccessRights.TOPIC.UPDATE_SPECIFICATION);

                    if (!string.IsNullOrEmpty(db_error))
                        return Unauthorized(db_error);

                    var spOp = new RndvSpOperations();
                    spOp.UpdateAccesRight(boFactory, SP, SP_VERSION, accessRight);

                    boFactory.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                // Handle any exceptions that occur during save  
                return BadRequest($"An error occurred: {ex.Message}");
            }

            return Ok("Update succeeded");
        }
        #endregion 
    }
}
