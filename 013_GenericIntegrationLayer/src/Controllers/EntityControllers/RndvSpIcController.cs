/*
 * Provides OData actions on one specification info card row, named by four decimal keys (SP,
 * SP_VERSION, IC, ICNODE), on top of the entity access inherited from EntityODataController under
 * RndvSpOpenFARAuthorizer. Each action opens a business object factory in a using block and runs
 * FARAndLicenseCheck for the PA application and PA_DATA feature. If that check returns a message,
 * the action returns Unauthorized before touching data. Otherwise it hands the work to
 * RndvSpIcOperations, StatusModifier or NextAvailableStatuses. Update and the three attribute
 * actions call SaveChanges inside the using block, before the factory is disposed.
 */
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Query;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.Model.EF;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Web.Http;
using RALSATO.Common;
using RALSATO.Common.Models;
using RALSATO.Helpers.FARAuthorizer;
using RALSATO.Models;
using RALSATO.Helpers.Mappers;
using RALSATO.Common.Operations;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// <see cref="RALSATO.Helpers.FARAuthorizer.RndvSpOpenFARAuthorizer"/>
    /// </summary>
    public class RndvSpIcController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpIc>
    {
        #region Public

        public RndvSpIcController() : base() {  }

        /// <summary>
        /// Performs an Update on a <see cref="RndvSpIc"/>
        /// </summary>
        /// <remarks>
        /// OData routing (WebApiConfig.cs) does not seem to work with HttpPatch or HttpPut
        /// </remarks>
        /// <param name="arguments">
        /// Expected input models: <see cref="UpdateSpIcArguments"/>
        /// </param>
        [HttpPost]
        [ODataRoute("RndvSpIc({sp},{sp_version},{ic},{icnode})/Update")]
        public IHttpActionResult Update([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, Delta<UpdateSpIcArguments> arguments)
        {
            // The factory is disposed when this block ends, so the lookup, the update and
            // SaveChanges must all happen inside it.
            using (var db = CreateBusinessObjectFactory())
            {
                // The rights check runs before any entity is read, so a caller without the
                // PA_ADD_DATA topic learns nothing about whether the card exists.
                string erMsg = FARAndLicenseCheck(db,
                    FunctionalAccessRights.APPLIC.PA, FunctionalAccessRights.FEATURE.PA_DATA, FunctionalAccessRights.TOPIC.PA_ADD_DATA);
                if (!string.IsNullOrEmpty(erMsg))
                { return Unauthorized(erMsg); }

                var updater = new RndvSpIcOperations();
                // The row is matched on all four keys together, so a card with the same IC but
                // another SP_VERSION is not picked up.
                var spIc = ((IQueryable<RndvSpIc>)db.GenericEntityLoader.GetEntities(
                    typeof(RndvSpIc).Name,
                    false))
                    .FirstOrDefault(x => x.SP == SP && x.SP_VERSION == SP_VERSION && x.IC == IC && x.ICNODE == ICNODE);
                // Returning here skips both the update and SaveChanges.
                if (spIc == null)
                    return NotFound("Info Card can not be found.");

                // Because arguments is a Delta, it carries only the properties present in the
                // request body; RndvSpIcOperations.Update decides how they are applied to the
                // loaded row.
                updater.Update(db, spIc, arguments);
                db.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        [HttpPost]
        [ODataRoute("RndvSpIc({sp},{sp_version},{ic},{icnode})/ChangeStatus")]
        public IHttpActionResult ChangeStatus
            ([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, NextStatus nextStatus)
        {
            // A zero key counts as missing, because an absent decimal route value is 0. Such a
            // request, or one without a target status, throws instead of returning a BadRequest
            // result.
            if (SP == 0 || SP_VERSION == 0 || IC == 0 || ICNODE == 0 || nextStatus == null || nextStatus.StatusTo == null)
                throw new Exception("Some parameters might be missing, this action must have ");

            using (var db = CreateBusinessObjectFactory())
            {
                string erMsg = FARAndLicenseCheck(db,
                    FunctionalAccessRights.APPLIC.PA, FunctionalAccessRights.FEATURE.PA_DATA, FunctionalAccessRights.TOPIC.PA_ADD_DATA);
                if (!string.IsNullOrEmpty(erMsg))
                { return Unauthorized(erMsg); }

                // GetInternal comes from the base controller and is filtered here with the same
                // four-key match that Update uses.
                var spIc = GetInternal(db).FirstOrDefault(x => x.SP == SP && x.SP_VERSION == SP_VERSION && x.IC == IC && x.ICNODE == ICNODE);

                // StatusTo is passed through Convert.ToDecimal, so the status code reaches
                // StatusModifier as a decimal together with the optional comment.
                new StatusModifier().ChangeStatus(db, spIc, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);
            }
            return Ok("Status change succeeded");
        }

        [HttpGet]
        [ODataRoute("RndvSpIc({sp},{sp_version},{ic},{icnode})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses
            ([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE)
        {
            // This uses the same zero-key guard as ChangeStatus, but there is no request body to
            // check.
            if (SP == 0 || SP_VERSION == 0 || IC == 0 || ICNODE == 0)
                throw new Exception("Some parameters might be missing, this action must have ");

            // The list starts empty and is replaced inside the using block, so it is still in
            // scope for mapping once the factory is disposed.
            var statuses = new List<StatusTransitionDTO>();
            using (var db = CreateBusinessObjectFactory())
            {
                // This read-only action checks the PA_EDIT_DATA topic, whereas the other actions
                // in this controller check PA_ADD_DATA.
                string erMsg = FARAndLicenseCheck(db,
                    FunctionalAccessRights.APPLIC.PA, FunctionalAccessRights.FEATURE.PA_DATA, FunctionalAccessRights.TOPIC.PA_EDIT_DATA);
                if (!string.IsNullOrEmpty(erMsg))
                { return Unauthorized(erMsg); }

                var spIc = GetInternal(db).FirstOrDefault(x => x.SP == SP && x.SP_VERSION == SP_VERSION && x.IC == IC && x.ICNODE == ICNODE);

                statuses = new NextAvailableStatuses().GetNextAvailableStatuses(db, spIc);
            }
            // The DTOs are mapped into the next-status shape after the using block, working on the
            // list that was already returned.
            return Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(statuses));
        }

        [HttpPost]
        [ODataRoute("RndvSpIc({sp},{sp_version},{ic},{icnode})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE 
            , NewAttribute newAttribute)
        {
            // The result is declared outside the using block so it can be returned after the
            // factory is disposed.
            NewAttributeResult result = null;

            using (var db = CreateBusinessObjectFactory())
            {
                string erMsg = FARAndLicenseCheck(db,
                    FunctionalAccessRights.APPLIC.PA, FunctionalAccessRights.FEATURE.PA_DATA, FunctionalAccessRights.TOPIC.PA_ADD_DATA);
                if (!string.IsNullOrEmpty(erMsg))
                { return Unauthorized(erMsg); }

                var updater = new RndvSpIcOperations();
                // The four keys are passed through as they are, and RndvSpIcOperations finds the
                // card itself. The request body describes the attribute to add.
                result = updater.AddAttributeToSpecificationInfoCard(db, SP, SP_VERSION, IC, ICNODE, newAttribute);

                db.SaveChanges();
            }

            return Ok(result);
        }

        [HttpPost]
        [ODataRoute("RndvSpIc({sp},{sp_version},{ic},{icnode})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE
            , AttributeToRemove attribute)
        {
            using (var db = CreateBusinessObjectFactory())
            {
                string erMsg = FARAndLicenseCheck(db,
                    FunctionalAccessRights.APPLIC.PA, FunctionalAccessRights.FEATURE.PA_DATA, FunctionalAccessRights.TOPIC.PA_ADD_DATA);
                if (!string.IsNullOrEmpty(erMsg))
                { return Unauthorized(erMsg); }

                var updater = new RndvSpIcOperations();
                var res = updater.RemoveSpecInfoCardAttribute(db, SP, SP_VERSION, IC, ICNODE, attribute);
                // When RemoveSpecInfoCardAttribute reports false, the request returns 400 and
                // SaveChanges is skipped.
                if (!res)
                    return BadRequest("The attribute was not found!");

                db.SaveChanges();
            }

            return Ok("Attribute removed successfully");
        }

        [HttpPost]
        [ODataRoute("RndvSpIc({sp},{sp_version},{ic},{icnode})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE
            , AttributeValue attribute)
        {
            using (var db = CreateBusinessObjectFactory())
            {
                string erMsg = FARAndLicenseCheck(db,
                    FunctionalAccessRights.APPLIC.PA, FunctionalAccessRights.FEATURE.PA_DATA, FunctionalAccessRights.TOPIC.PA_ADD_DATA);
                if (!string.IsNullOrEmpty(erMsg))
                { return Unauthorized(erMsg); }

                var updater = new RndvSpIcOperations();
                // UpdateSpecInfoCardAttribute reports through a boolean whether the attribute was
                // found. A false result returns 400 without saving, and a true result saves the
                // pending changes.
                var res = updater.UpdateSpecInfoCardAttribute(db, SP, SP_VERSION, IC, ICNODE, attribute);
                if (!res)
                    return BadRequest("The attribute was not found!");

                db.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        #endregion
    }
}
