using GenericIntegrationLayer.Controllers.EntityControllers;
using GenericIntegrationLayer.Helpers;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Common.Enums;
using RnD.Model.EF;
using RnD.Security;
using System;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData;
using System.Web.Http.ModelBinding;
using System.ComponentModel.DataAnnotations;
using RALSATO.Common;
using RALSATO.Common.Models;
using Microsoft.AspNet.OData.Routing;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// This class represents the OData endpoint for the RndvPc.
    /// </summary>
    public class RndvPcController : EntityODataController<RndvPriceFARAuthorizer, RndvPc>
    {
        #region "Access rights"

        /// <summary>
        /// These three constants identify the access right that every price action in this
        /// controller passes to the access and licence check, so all five actions are gated by the
        /// same right.
        /// </summary>
        private const FunctionalAccessRights.APPLIC PriceApplication = (FunctionalAccessRights.APPLIC)1;
        private const FunctionalAccessRights.FEATURE PriceFeature = (FunctionalAccessRights.FEATURE)15;
        private const FunctionalAccessRights.TOPIC PriceTopic = (FunctionalAccessRights.TOPIC)70;

        #endregion

        #region "Actions"

        /// <summary>
        /// Creates a new price using the incoming arguments
        /// </summary>
        /// <param name="arguments">The model containing the arguments</param>
        /// <returns>Returns a object containing the PC and the type of it</returns>
        [HttpPost]
        [ODataRoute("CreatePrice")]
        public IHttpActionResult CreatePrice(PriceArguments arguments)
        {
            // The response is created before validation but is only filled and returned after the
            // save succeeds.
            var result = new PriceResponse();

            // If there are input validation errors, return a bad request response
            if (!this.ModelState.IsValid)
            {
                return this.BadRequest(ModelState.GetValidationErrors());
            }

            // Any exception from the check, the helper or the save becomes a 400 carrying the
            // exception message, and no partial result is returned.
            try
            {
                using (var boFactory = this.CreateBusinessObjectFactory())
                {
                    // The check runs inside the factory scope because it needs the factory. It
                    // must come before the helper call so an unauthorised caller never reaches the
                    // create logic.
                    var farErrorMessage = this.FARAndLicenseCheck(boFactory, PriceApplication, PriceFeature, PriceTopic);

                    // An empty or null message means access is granted. Any text is passed back
                    // unchanged as the unauthorised reason.
                    if (!String.IsNullOrEmpty(farErrorMessage))
                    {
                        return this.Unauthorized(farErrorMessage);
                    }

                    var helper = new RndvPcOperations();

                    // Only the ID and price type of the created price are copied into the
                    // response, not the whole entity.
                    var returnedPrice = helper.CreatePrice(boFactory, arguments);

                    result.PC = returnedPrice.ID;
                    result.PRICE_TYPE = returnedPrice.PriceType;

                    // Changes are saved only after the response fields are read. If the save
                    // throws, the caller gets a 400 and not the filled response.
                    boFactory.SaveChanges(null, true);
                }

            }
            catch (Exception ex)
            {
                // Only the message is exposed, not the stack trace.
                return this.BadRequest("An error occurred: " + ex.Message);
            }

            return this.Ok(result);
        }

        /// <summary>
        /// Updates the model properties for a PC
        /// </summary>
        /// <param name="PC">The PC</param>
        /// <param name="arguments">The updated model values</param>
        /// <returns>Returns "Update succeeded" if successfull or an error if something fails</returns>
        [HttpPost]
        [ODataRoute("RndvPc({pc})/UpdatePrice")]
        public IHttpActionResult UpdatePrice([FromODataUri] decimal PC, UpdatePriceArguments arguments)
        {

            // If there are input validation errors, return a bad request response
            if (!this.ModelState.IsValid)
            {
                return this.BadRequest(ModelState.GetValidationErrors());
            }

            try
            {
                using (var boFactory = this.CreateBusinessObjectFactory())
                {
                    var farErrorMessage = this.FARAndLicenseCheck(boFactory, PriceApplication, PriceFeature, PriceTopic);

                    if (!String.IsNullOrEmpty(farErrorMessage))
                    {
                        return this.Unauthorized(farErrorMessage);
                    }

                    var helper = new RndvPcOperations();

                    // The key comes from the route segment RndvPc({pc}), bound through
                    // FromODataUri, while the new values come from the request body.
                    helper.UpdatePrice(boFactory, PC, arguments);

                    // Saving happens once per request, after the helper has applied all changes on
                    // the same factory.
                    boFactory.SaveChanges(null, true);
                }
            }
            catch (Exception ex)
            {
                return this.BadRequest("An error occurred: " + ex.Message);
            }

            return this.Ok("Update succeeded");
        }

        /// <summary>
        /// Add a new attribute to a PC
        /// </summary>
        /// <param name="PC">The PC</param>
        /// <param name="newAttribute">The new attribute</param>
        /// <returns>The new attribute</returns>
        [HttpPost]
        [ODataRoute("RndvPc({pc})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal PC, NewAttribute newAttribute)
        {
            // This stays null only if an earlier step exits. On success it holds what the helper
            // returned.
            NewAttributeResult value = null;

            using (var boFactory = this.CreateBusinessObjectFactory())
            {
                var farErrorMessage = this.FARAndLicenseCheck(boFactory, PriceApplication, PriceFeature, PriceTopic);

                if (!String.IsNullOrEmpty(farErrorMessage))
                {
                    return this.Unauthorized(farErrorMessage);
                }

                var helper = new RndvPcOperations();

                // The attribute is added on the factory's unit of work and is stored only by the
                // save that follows.
                value = helper.AddAttribute(boFactory, PC, newAttribute);

                boFactory.SaveChanges(null, true);
            }

            return this.Ok(value);
        }

        /// <summary>
        /// Updates an attribute connected to a PC
        /// </summary>
        /// <param name="PC">The PC</param>
        /// <param name="attribute">The attribute to update</param>
        /// <returns>Returns a ok result if successfull and a bad request if not</returns>
        [HttpPost]
        [ODataRoute("RndvPc({pc})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal PC, AttributeValue attribute)
        {

            using (var boFactory = this.CreateBusinessObjectFactory())
            {
                var farErrorMessage = this.FARAndLicenseCheck(boFactory, PriceApplication, PriceFeature, PriceTopic);

                if (!String.IsNullOrEmpty(farErrorMessage))
                {
                    return this.Unauthorized(farErrorMessage);
                }

                var helper = new RndvPcOperations();

                var found = helper.UpdateAttribute(boFactory, PC, attribute);

                // A false result skips the save, so nothing the helper staged before failing its
                // lookup is written.
                if (!found)
                {
                    return this.BadRequest("The attribute was not found!");
                }

                // Saving happens only after the attribute was found and updated.
                boFactory.SaveChanges(null, true);
            }

            return this.Ok("Update succeeded");
        }

        /// <summary>
        /// Adds a remove flag to an attribute connected to a PC
        /// </summary>
        /// <param name="PC">The PC</param>
        /// <param name="attribute">The attribute-id to remove</param>
        /// <returns>An ok result</returns>
        [HttpPost]
        [ODataRoute("RndvPc({pc})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal PC, AttributeToRemove attribute)
        {

            using (var boFactory = this.CreateBusinessObjectFactory())
            {
                var farErrorMessage = this.FARAndLicenseCheck(boFactory, PriceApplication, PriceFeature, PriceTopic);

                if (!String.IsNullOrEmpty(farErrorMessage))
                {
                    return this.Unauthorized(farErrorMessage);
                }

                var helper = new RndvPcOperations();

                // The helper flags the attribute for removal rather than deleting it. The result
                // reports whether it existed on this PC.
                var found = helper.RemoveAttribute(boFactory, PC, attribute);

                // The not-found case returns before the save, matching UpdateAttribute.
                if (!found)
                {
                    return this.BadRequest("The attribute was not found!");
                }

                boFactory.SaveChanges(null, true);
            }

            return this.Ok("Attribute removed successfully");
        }
        #endregion


    }
}
