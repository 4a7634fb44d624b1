/*
 * Exposes OData actions on a sample parameter group, which is addressed by the three decimal keys
 * SC, PG and PGNODE. It builds on the generic entity controller, which supplies the business
 * object factory, the access and license check, and the base entity query. Each action opens a
 * factory in a using block and runs the access check, returning Unauthorized before any data is
 * read. It then hands the work to an operations class. Write actions call SaveChanges last, inside
 * the block, so any early return leaves nothing persisted.
 */
#region using directives

using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Web.Http;

using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;

using RALSATO.Models;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using RnD.Common.Enums;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Model;
using RnD.Model.EF;
using RALSATO.Helpers.Mappers;
using RnD.BusinessLayer.Interfaces;


#endregion

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// Represents OData controller class which can be accessed over WebAPI
    /// <remarks>Please use the 'add item' in Visual Studio to generate this code</remarks>
    ///	</summary>
    public class RndvScPgController : EntityODataController<RndvScOpenFARAuthorizer, RndvScPg>
    {
        /// <summary>
        /// Adds nothing to the base constructor; the entity type and the authorizer come from the
        /// generic arguments of the base class.
        /// </summary>
        public RndvScPgController() : base()
        {
        }

        /// <summary>
        /// Updates parameter group
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvScPg({sc},{pg},{pgnode})/Update")]
        public IHttpActionResult Update([FromODataUri]decimal SC, [FromODataUri]decimal PG, [FromODataUri]decimal PGNODE, Delta<UpdateScPgArguments> arguments)
        {
            // Model state covers the bound Delta body and is checked before a factory is created,
            // so an invalid request does no data work.
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState);
            }

            // The factory is disposed at the end of this block, so the lookup, the change and
            // SaveChanges must all happen inside it.
            using (IEventAwareObjectFactory boFactory = CreateBusinessObjectFactory())
            {                
                // The check returns an error text, and null or empty means access is granted. The
                // write actions here use the _Sub topic, while GetNextAvailableStatuses checks the
                // SampleManagement topic.
                var error = FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.SampleDevelopment,
                                            FunctionalAccessRights.FEATURE.SampleManagement, FunctionalAccessRights.TOPIC.SampleDevelopment_SampleManagement_Sub);
                if (!String.IsNullOrEmpty(error)) return Unauthorized(error);

                RndvScPgOperations operations = new RndvScPgOperations();
                // The lookup uses all three keys, and a null result is turned into a 404 below.
                var parameterGroup = operations.GetParameterGroup(boFactory, SC, PG, PGNODE);
                if (parameterGroup == null) return NotFound("Parameter Group can not be found.");

                // The Delta is passed through unchanged, so the operations class decides which of
                // its set properties are applied to the loaded group.
                operations.Update(boFactory, parameterGroup, arguments);  

                // Changes made by the operations stay pending until this call, so the Unauthorized
                // and NotFound returns above leave the data untouched.
                boFactory.SaveChanges(null, true);
            }

            return Ok("Update succeeded");
        }

        /// <summary>
        /// Get next available statuses for given combination of simple, subsimple and parameter group number
        /// </summary>
        [HttpGet]
        [ODataRoute("RndvScPg({sc},{pg},{pgnode})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses([FromODataUri]decimal SC, [FromODataUri]decimal PG,[FromODataUri]decimal PGNODE)
        {
            //Sample number, group and subgroup
            if (SC == 0 || PG == 0 || PGNODE == 0) throw new Exception("Some parameters might be missing, this action must have ");

            // Declared outside the using block so the result can be mapped after the factory has
            // been disposed.
            List<StatusTransitionDTO> result;
            using (IEventAwareObjectFactory boFactory = CreateBusinessObjectFactory())
            {
                // This read action checks the SampleManagement topic rather than the _Sub topic
                // used by the write actions.
                var error = FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.SampleDevelopment,
                                            FunctionalAccessRights.FEATURE.SampleManagement, FunctionalAccessRights.TOPIC.SampleDevelopment_SampleManagement);
                if (!String.IsNullOrEmpty(error)) return Unauthorized(error);

                // The key filter is composed on the base entity query. The sample is null when no
                // row matches all three keys, and that null is passed on unchanged.
                var sample = GetInternal(boFactory).FirstOrDefault(x => x.SC == SC && x.PG == PG && x.PGNODE == PGNODE);

                NextAvailableStatuses operation = new NextAvailableStatuses();
                result = operation.GetNextAvailableStatuses(boFactory, sample);
            }
            // The status transition DTOs are mapped to the response shape only after the factory
            // is released.
            return Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(result));
        }

        /// <summary>
        /// Change status for given combination of simple, subsimple and parameter group number
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvScPg({sc},{pg},{pgnode})/ChangeStatus")]
        public IHttpActionResult ChangeStatus([FromODataUri]decimal SC, [FromODataUri]decimal PG,[FromODataUri]decimal PGNODE, NextStatus nextStatus)
        {
            //Sample number, group and subgroup
            if (SC == 0 || PG == 0 || PGNODE == 0 || nextStatus == null || nextStatus.StatusTo == null) throw new Exception("Some parameters might be missing, this action must have ");

            using (IEventAwareObjectFactory boFactory = CreateBusinessObjectFactory())
            {
                var error = FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.SampleDevelopment,
                                            FunctionalAccessRights.FEATURE.SampleManagement, FunctionalAccessRights.TOPIC.SampleDevelopment_SampleManagement_Sub);
                if (!String.IsNullOrEmpty(error)) return Unauthorized(error);

                // Same three-key lookup as GetNextAvailableStatuses, and the result is passed to
                // the status modifier as it is.
                var sample = GetInternal(boFactory).FirstOrDefault(x => x.SC == SC && x.PG == PG && x.PGNODE == PGNODE);
                StatusModifier operation = new StatusModifier();
                // StatusTo is converted to decimal at this point, so for example "3" becomes 3. A
                // value that cannot be converted throws before SaveChanges, and nothing is stored.
                operation.ChangeStatus(boFactory, sample, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);

                // Persists the status change together with whatever the modifier queued in the
                // same factory.
                boFactory.SaveChanges(null, true);
            }
            return Ok("Status change succeeded");
        }

        /// <summary>
        /// Adds attribute on the given fixed parameter group. 
        /// </summary>
        /// <remarks> For multiline attributes, this operation will add the attribute in the next empty line. If the attribute already exist (in sequential
        /// order), it does not re-add it.</remarks>
        [HttpPost]
        [ODataRoute("RndvScPg({sc},{pg},{pgnode})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri]decimal SC, [FromODataUri]decimal PG, [FromODataUri]decimal PGNODE, NewAttribute newAttribute)
        {
            if (SC == 0 || PG == 0 || PGNODE == 0) throw new Exception("Some parameters might be missing, this action must have ");

            // Initialised to null so it is definitely assigned when it is returned after the using
            // block.
            NewAttributeResult result = null;
            using (IEventAwareObjectFactory boFactory = CreateBusinessObjectFactory())
            {
                var error = FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.SampleDevelopment,
                                            FunctionalAccessRights.FEATURE.SampleManagement, FunctionalAccessRights.TOPIC.SampleDevelopment_SampleManagement_Sub);
                if (!String.IsNullOrEmpty(error)) return Unauthorized(error);

                RndvScPgOperations operations = new RndvScPgOperations();
                // Unlike Update, the operations class resolves the group from the keys itself.
                // Whatever result it returns is sent back to the client unchanged.
                result = operations.AddAttributeToSampleParameterGroup(boFactory, SC, PG, PGNODE, newAttribute);                

                boFactory.SaveChanges(null, true);
            }
            return Ok(result);
        }

        /// <summary>
        /// Removes attribute on the given fixed parameter group.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvScPg({sc},{pg},{pgnode})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri]decimal SC, [FromODataUri]decimal PG, [FromODataUri]decimal PGNODE, AttributeToRemove attribute)
        {
            using (IEventAwareObjectFactory boFactory = CreateBusinessObjectFactory())
            {
                var error = FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.SampleDevelopment,
                                            FunctionalAccessRights.FEATURE.SampleManagement, FunctionalAccessRights.TOPIC.SampleDevelopment_SampleManagement_Sub);
                if (!String.IsNullOrEmpty(error)) return Unauthorized(error);

                RndvScPgOperations operations = new RndvScPgOperations();
                // A false result means the attribute was not found on the group addressed by the
                // three keys.
                bool removed = operations.RemoveAttributeFromSampleParameterGroup(boFactory, SC, PG, PGNODE, attribute);

                // Returning here disposes the factory without SaveChanges, so nothing pending is
                // written.
                if (!removed) return BadRequest("The attribute was not found!");

                boFactory.SaveChanges(null, true);
            }
            // Reached only after a successful save, once the factory has been disposed.
            return Ok("Attribute removed successfully");
        }

        /// <summary>
        /// Updates attribute on the given fixed parameter group. 
        /// </summary>
        /// <remarks> By updating attributes, you can enter data the same way you do for 'Missing Attributes'.</remarks>
        [HttpPost]
        [ODataRoute("RndvScPg({sc},{pg},{pgnode})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri]decimal SC, [FromODataUri]decimal PG, [FromODataUri]decimal PGNODE, AttributeValue attribute)
        {
            using (IEventAwareObjectFactory boFactory = CreateBusinessObjectFactory())
            {
                var error = FARAndLicenseCheck(boFactory, FunctionalAccessRights.APPLIC.SampleDevelopment,
                                            FunctionalAccessRights.FEATURE.SampleManagement, FunctionalAccessRights.TOPIC.SampleDevelopment_SampleManagement_Sub);
                if (!String.IsNullOrEmpty(error)) return Unauthorized(error);

                RndvScPgOperations operations = new RndvScPgOperations();
                // Follows the same contract as RemoveAttribute: false means the attribute was not
                // found, and the request ends before any save.
                bool updated = operations.UpdateSampleParameterGroupAttribute(boFactory, SC, PG, PGNODE, attribute);

                if (!updated) return BadRequest("The attribute was not found!");

                // The save runs only after a confirmed update, so a missing attribute never
                // commits partial work.
                boFactory.SaveChanges(null, true);
            }
            return Ok("Update succeeded");
        }
    }
}
