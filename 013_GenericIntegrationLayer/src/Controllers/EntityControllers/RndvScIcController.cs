/*
 * Exposes OData actions on RndvScIc entities addressed by the three-part key SC, IC and ICNODE.
 * The actions update the entity, add, remove and update its attributes, list its next available
 * statuses and change its status. Each action opens a business object factory in a using block and
 * runs FARAndLicenseCheck before any other work in that block. It then delegates to
 * RndvScIcOperations, NextAvailableStatuses or StatusModifier. Update and the three attribute
 * actions commit with uow.SaveChanges inside the same block, so their early returns for not found
 * or bad request skip that call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Http;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers;
using RALSATO.Helpers.FARAuthorizer;
using RALSATO.Helpers.Mappers;
using RALSATO.Models;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.Model;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// Query behavior and GetInternal, used below to look up an entity by key, come from
    /// EntityODataController, parameterized with RndvScOpenFARAuthorizer and RndvScIc.
    /// </summary>
    public class RndvScIcController : EntityODataController<RndvScOpenFARAuthorizer, RndvScIc>
    {
        /// <summary>
        /// Partial update: the Delta carries only the UpdateIcArguments properties the client sent,
        /// and it is passed to RndvScIcOperations.Update together with the entity loaded by
        /// GetInfoCard.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvScIc({sc},{ic},{icnode})/Update")]
        public IHttpActionResult Update([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE,
            Delta<UpdateIcArguments> arguments)
        {
            using (var uow = CreateBusinessObjectFactory())
            {
                // A non-empty string means access is refused and holds the message sent back with
                // Unauthorized; null or empty lets the action continue.
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                    FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                var operations = new RndvScIcOperations();
                var updateEntity = operations.GetInfoCard(uow, SC, IC, ICNODE);

                // An unknown key returns 404 before Update runs, so SaveChanges is not reached.
                if (updateEntity == null)
                {
                    return NotFound("Info Card can not be found.");
                }

                operations.Update(uow, updateEntity, arguments);
                uow.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// Unlike Update, there is no not-found branch here; whatever AddAttributeToSampleInfoCard
        /// returns is sent back as the response body.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvScIc({sc},{ic},{icnode})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE,
            NewAttribute newAttribute)
        {
            // Declared outside the using block so the value is still in scope for Ok after the
            // factory is disposed.
            NewAttributeResult result = null;

            using (var uow = CreateBusinessObjectFactory())
            {
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                    FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                var operations = new RndvScIcOperations();
                result = operations.AddAttributeToSampleInfoCard(uow, SC, IC, ICNODE, newAttribute);
                uow.SaveChanges();
            }

            return Ok(result);
        }

        [HttpPost]
        [ODataRoute("RndvScIc({sc},{ic},{icnode})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, AttributeToRemove attribute)
        {
            using (var uow = CreateBusinessObjectFactory())
            {
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                    FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                var operations = new RndvScIcOperations();
                var result = operations.RemoveSampleInfoCardAttribute(uow, SC, IC, ICNODE, attribute);

                // False from RemoveSampleInfoCardAttribute means no matching attribute; returning
                // here means SaveChanges is not called.
                if (!result)
                {
                    return BadRequest("The attribute was not found!");
                }

                uow.SaveChanges();
            }

            return Ok("Attribute removed successfully");
        }

        [HttpGet]
        [ODataRoute("RndvScIc({sc},{ic},{icnode})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE)
        {
            // A zero in any key part throws before the factory is opened; for example SC=5, IC=0,
            // ICNODE=1 throws, while 5, 1, 1 passes.
            if (SC == decimal.Zero || IC == decimal.Zero || ICNODE == decimal.Zero)
            {
                throw new Exception($"Some parameters might be missing, this action must have ");
            }

            List<StatusTransitionDTO> nextAvailableStatuses;

            using (var uow = CreateBusinessObjectFactory())
            {
                // This read-only action checks the VIEW topic, where every other action in this
                // controller checks EDIT.
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                                                                  FunctionalAccessRights.TOPIC.VIEW);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                // Looks the entity up through the base query, filtering on all three key parts;
                // FirstOrDefault yields null when nothing matches.
                var infoCard = GetInternal(uow).FirstOrDefault(x => x.SC == SC && x.IC == IC && x.ICNODE == ICNODE);

                nextAvailableStatuses = new NextAvailableStatuses().GetNextAvailableStatuses(uow, infoCard);
            }

            // The status transition list is mapped to the client-facing shape after the factory
            // has been disposed.
            return Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(nextAvailableStatuses));
        }

        [HttpPost]
        [ODataRoute("RndvScIc({sc},{ic},{icnode})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, AttributeValue attribute)
        {
            using (var uow = CreateBusinessObjectFactory())
            {
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                    FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                var operations = new RndvScIcOperations();
                // Returns false when the attribute to update cannot be found, which leads to the
                // 400 below and no SaveChanges.
                var result = operations.UpdateSampleInfoCardAttribute(uow, SC, IC, ICNODE, attribute);

                if (!result)
                {
                    return BadRequest("The attribute was not found!");
                }
                
                uow.SaveChanges();
            }

            return Ok("Update succeeded");
        }
        
        [HttpPost]
        [ODataRoute("RndvScIc({sc},{ic},{icnode})/ChangeStatus")]
        public IHttpActionResult ChangeStatus([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, NextStatus nextStatus)
        {
            // Besides the three key parts, a body with a StatusTo value is required; the ?.
            // operator makes a missing body fail the same check rather than throw a
            // NullReferenceException.
            if (SC == decimal.Zero || IC == decimal.Zero || ICNODE == decimal.Zero || nextStatus?.StatusTo == null)
            {
                throw new Exception($"Some parameters might be missing, this action must have ");
            }

            using (var uow = CreateBusinessObjectFactory())
            {
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                                                                  FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }
                var infoCard = GetInternal(uow).FirstOrDefault(x => x.SC == SC && x.IC == IC && x.ICNODE == ICNODE);

                // StatusTo is converted with Convert.ToDecimal, which throws if its value cannot
                // be read as a number.
                new StatusModifier().ChangeStatus(uow, infoCard, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);
            }

            return Ok("Status change succeeded");
        }
    }
}
