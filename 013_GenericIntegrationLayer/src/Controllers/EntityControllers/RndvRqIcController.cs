using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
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
using RALSATO.Models;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.BusinessLayer.Interfaces.Documents;
using RALSATO.Common.Models;
using Microsoft.AspNet.OData.Extensions;
using RnD.Model;
using RALSATO.Helpers;
using Newtonsoft.Json;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{    
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// OData controller for info card rows of a request, keyed by RQ, IC and ICNODE. Every action
    /// runs the functional access right and licence check before any lookup or change, and saves
    /// through one unit of work.
    /// </summary>
    public class RndvRqIcController : EntityODataController<RndvRqOpenFARAuthorizer, RndvRqIc>
    {        
        /// <summary>
        /// Update an INFOCARD.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <param name="arguments">Arguments are: 
        /// <ul>
        /// <li>PA</li> 
        /// <li>ALTERNATIVEONR</li>
        /// <li>MANDATORY</li>
        /// <li>DESCRIPTION</li>
        /// </ul>
        /// .
        /// </param>
        /// <returns></returns>
        [HttpPost]
        [ODataRoute("RndvRqIc({rq},{ic},{icnode})/Update")]
        public IHttpActionResult Update([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, Delta<UpdateIcArguments> arguments)
        {
            // Set on both branches so the unit of work is disposed before the result is returned.
            IHttpActionResult returnValue;

            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                // An unauthorised caller is rejected before the info card is read, so it learns
                // nothing about whether the card exists.
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                var entityOperations = new RndvRqIcOperations();
                var updatableEntity = entityOperations.GetInfoCard(
                    unitOfWork,
                     RQ, 
                     IC,
                    ICNODE);

                // A missing card gives 404, and nothing is saved.
                if (updatableEntity == null)
                {
                    returnValue = NotFound("Info Card can not be found.");
                }
                else
                {
                    //Update the fields with the given values.
                    entityOperations.Update<UpdateIcArguments, IInfoCard>(unitOfWork, updatableEntity, arguments);

                    // Only the properties set in the Delta are applied, so fields left out of the
                    // request body keep their stored values.
                    unitOfWork.SaveChanges(null, true);
                    returnValue = Ok("Update succeeded");
                }

            }
            return returnValue;
        }

        /// <summary>
        /// Get next available statuses.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <returns></returns>
        [HttpGet]
        [ODataRoute("RndvRqIc({rq},{ic},{icnode})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE)
        {
            // Zero is what the binder leaves for a key it could not read, so any zero key is
            // treated as a missing parameter and the request fails with an exception instead of a
            // 4xx result.
            if (RQ == 0 || IC == 0 || ICNODE == 0)
                throw new Exception("Some parameters might be missing, this action must have ");

            IHttpActionResult returnValue;
            List<StatusTransitionDTO> statusTransitionDtos = null;

            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                // This action is checked against the REQUEST topic, while the other info card
                // actions use INFOCARD.
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.REQUEST);
                if (!string.IsNullOrEmpty(error))
                {
                    returnValue = Unauthorized(error);
                }
                else
                {
                    // The entity may be null when no card matches. It is passed on as it is.
                    RndvRqIc entity = GetInternal(unitOfWork).FirstOrDefault(x => x.RQ == RQ && x.IC == IC && x.ICNODE == ICNODE);                    

                    statusTransitionDtos = new NextAvailableStatuses().GetNextAvailableStatuses(unitOfWork, entity);
                    // The transitions are mapped to the NextStatuses shape before they are
                    // returned, so the response does not expose the transition DTOs.
                    returnValue = Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(statusTransitionDtos));
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Set a new status.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <param name="nextStatus">nextStatus is a JSON formatted text with the following properties: 
        /// <ul> 
        /// <li>StatusTo</li> 
        /// <li>Comment</li> 
        /// </ul>
        /// . 
        /// StatusTo is the status's ID which will be the next state of the entity.
        /// Comment is a comment for this status change.
        /// Example JSON formatted text:                                      
        /// <br> 
        /// { 
        /// <br> 
        ///     "StatusTo": 7, 
        /// <br> 
        ///     "Comment": "Good luck! :)" 
        /// <br> 
        /// }
        /// .
        /// </param>
        /// <returns></returns>
        [HttpPost]
        [ODataRoute("RndvRqIc({rq},{ic},{icnode})/ChangeStatus")]
        public IHttpActionResult ChangeStatus([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, NextStatus nextStatus)
        {
            // StatusTo must be present because it is converted to decimal below. A missing body or
            // a missing StatusTo fails here, before the access check.
            if (RQ == 0 || IC == 0 || ICNODE == 0 || nextStatus == null || nextStatus.StatusTo == null)
                throw new Exception("Some parameters might be missing, this action must have ");

            IHttpActionResult returnValue;            

            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                if (!string.IsNullOrEmpty(error))
                {
                    returnValue = Unauthorized(error);
                }
                else
                {
                    RndvRqIc entity = GetInternal(unitOfWork).FirstOrDefault(x => x.RQ == RQ && x.IC == IC && x.ICNODE == ICNODE);
                    if (entity == null)
                        return NotFound("Info Card can not be found.");

                    // The status change and its comment go through StatusModifier, and nothing is
                    // persisted until SaveChanges runs.
                    new StatusModifier().ChangeStatus(unitOfWork, entity, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);
                    unitOfWork.SaveChanges(null, true);

                    returnValue = Ok("Status change succeeded");
                }
            }
            return returnValue;
        }
                
        /// <summary>
        /// Add a new attribute to owner.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <param name="newAttribute">newAttribute is a JSON formatted text with the following properties:
        /// <ul> 
        /// <li>attributeName</li> 
        /// <li>attributeGroupId</li> 
        /// </ul>
        /// .
        /// Example JSON formatted text:                                      
        /// <br> 
        /// A new Text Line attribute: 
        /// { 
        /// <br> 
        ///     "TLDTO": { 
        /// <br> 
        ///         "D_TLDESC": "New Line's description" 
        /// <br> 
        ///     }, 
        /// <br> 
        ///     "IFName": "IFTEST",
        /// <br> 
        ///     "IFClassName": "IFTEST" 
        /// <br> 
        /// }
        /// <br> 
        /// A new Single Line attribute: 
        /// { 
        /// <br> 
        ///     "Data": { 
        /// <br> 
        ///         "D_SLDESC": "New Line's description" 
        /// <br> 
        ///     }, 
        /// <br> 
        ///     "SLPrefix": "SLPrefix" 
        /// <br> 
        /// }
        /// <br> 
        /// A new Referenced Object attribute: 
        /// { 
        /// <br> 
        ///     "ENTITYID": 2190, 
        /// <br> 
        ///     "SELECTED": null, 
        /// <br> 
        ///     "SELECTEDVALUES": null, 
        /// <br> 
        ///     "SELECTEDOBJECTCONDITIONS": [ 
        /// <br> 
        ///         { 
        /// <br> 
        ///             "ENTITYID": 2190, 
        /// <br> 
        ///             "INFOFIELDNAME": null, 
        /// <br> 
        ///             "INFOFIELDID": null, 
        /// <br> 
        ///             "OPERATORNAME": "DOESNOTSTART",
        /// <br> 
        ///             "OPERATORID": 3, 
        /// <br> 
        ///             "ATTRIBUTEVALUEID": null, 
        /// <br> 
        ///             "VALUETOTESTNUMBER": null, 
        /// <br> 
        ///             "VALUETOTESTSTRING": "NotStart" 
        /// <br> 
        ///         } 
        /// <br> 
        ///     ] 
        /// <br> 
        /// }
        /// <br> 
        /// A new Precomputed Attribute: 
        /// { 
        /// <br> 
        ///     "Alternative": 0 
        /// <br> 
        /// }
        /// <br> 
        /// A new Shape attribute: 
        /// { 
        /// <br> 
        ///     "SSDTO" : { 
        /// <br> 
        ///         "SSDESC" : "Shape Description", 
        /// <br> 
        ///     } 
        /// <br> 
        /// }
        /// .
        /// </param>
        /// <returns></returns>
        [HttpPost]
        [ODataRoute("RndvRqIc({rq},{ic},{icnode})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, NewAttribute newAttribute)
        {
            // Stays null only if an early return happens, so a successful call always returns the
            // operation's result.
            NewAttributeResult response = null;

            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                RndvRqIcOperations requestOperations = new RndvRqIcOperations();
                // The request keys and the attribute description are passed straight to the
                // operation, which chooses the attribute kind from the JSON shape.
                response = requestOperations.AddAttributeToRequest(unitOfWork, RQ, IC, ICNODE, newAttribute);

                unitOfWork.SaveChanges(null, true);
 
            }

            return Ok(response);
        }

        /// <summary>
        /// Changes the value of an existing attribute on the info card. It returns 400 when no
        /// matching attribute is found.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRqIc({rq},{ic},{icnode})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, AttributeValue attribute)
        {
            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                RndvRqIcOperations requestOperations = new RndvRqIcOperations();

                var arguments = attribute;

                bool attributeFound = requestOperations.UpdateRequestAttribute(unitOfWork, RQ, IC, ICNODE, arguments);

                // Nothing is saved when the attribute is missing, so a failed lookup leaves no
                // partial change.
                if (!attributeFound)
                    return BadRequest("The attribute was not found!");

                unitOfWork.SaveChanges(null, true);

            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// Removes an attribute from the info card. It returns 400 when the attribute is not found.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvRqIc({rq},{ic},{icnode})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, AttributeToRemove attribute)
        {
            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                RndvRqIcOperations requestOperations = new RndvRqIcOperations();

                bool attributeFound = requestOperations.RemoveRequestAttribute(unitOfWork, RQ, IC, ICNODE, attribute);

                if (!attributeFound)
                    return BadRequest("The attribute was not found!");

                // The removal only becomes permanent here. Returning before this line discards it.
                unitOfWork.SaveChanges(null, true);

            }

            return Ok("Attribute removed successfully");
        }
    }
}
