/*
 * Exposes sample-specific OData actions on top of the generic entity controller: updating a
 * sample, two ways of creating one, adding, updating and removing attributes, listing the next
 * allowed statuses and changing the status. Every action opens a business object factory in a
 * using block and runs the functional access right and license check first. A non-empty result
 * from that check ends the request with Unauthorized before any business operation. The work is
 * then handed to RndvScOperations, NextAvailableStatuses or StatusModifier with the same factory.
 * Actions that write call SaveChanges only after the operation has returned without an early exit.
 */
using System;
using System.Linq;
using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using LorriVio.RALSATO.Common.Operations;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Common.Enums;
using RnD.Model;
using CommonEnums = RnD.Common.Enums;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Models;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers;
using RALSATO.Helpers.Mappers;
using System.Collections.Generic;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
	/// <summary>
	/// Controller for Table for Samples controller for OData endpoint access.
	/// </summary>
	public class RndvScController : EntityODataController<RALSATO.Helpers.FARAuthorizer.RndvScOpenFARAuthorizer, RndvSc>
	{
		/// <summary>
		/// Updates the given sample.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSc({sc})/Update")]
		public IHttpActionResult Update([FromODataUri] decimal SC, Delta<UpdateScArguments> arguments)
		{
			// Validation runs before a factory is created, so an invalid Delta payload returns 400
			// with the raw ModelState and never reaches the business layer.
			if (!ModelState.IsValid)
			{
		       	return BadRequest(ModelState);
			}

			using (var businessFactory = CreateBusinessObjectFactory())
			{
				// FARAndLicenseCheck returns the name of the failing right or license; null or
				// empty means the caller may proceed.
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory, 
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.UpdateSample // 111
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var ops = new RndvScOperations();

				// The sample is loaded by its SC key; a null result becomes a 404 before any
				// change is attempted.
				var sample = ops.GetSample(businessFactory, SC);

				if (sample == null)
				{
					return NotFound("Sample can not be found.");
				}

				// The Delta is passed on unchanged, so ops.Update receives both the argument
				// values and the set of properties the caller actually sent.
				ops.Update<UpdateScArguments, ISample>(businessFactory, sample, arguments);

				// Reached only if Update returns normally; an exception leaves the using block and
				// disposes the factory without saving.
				businessFactory.SaveChanges();
			}

			return Ok("Update succeeded");
		}

		/// <summary>
		/// Creates a new sample in LIMS system based on the given parameters.
		/// </summary>
		[HttpPost]
		[ODataRoute("CreateSampleBySampleTypeId")]
		public IHttpActionResult CreateSampleBySampleTypeId(CreateSampleByIdArgument argument)
		{
			if (!ModelState.IsValid)
			{
				// Unlike Update, validation errors are reshaped through
				// ValidationHelpers.GetValidationErrors rather than returned as the raw
				// ModelState.
				return BadRequest(Helpers.ValidationHelpers.GetValidationErrors(ModelState));
			}

			// Declared outside the using block so the mapped response can be returned after the
			// factory is disposed.
			SampleResponse sampleResponse = new SampleResponse();

			using (var businessFactory = CreateBusinessObjectFactory())
			{
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.CreateSample //106
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var ops = new RndvScOperations();

				// argument.ID is read through .Value, so this overload of Create needs an ID to be
				// present.
				var sampleDTO = ops.Create(businessFactory, argument.ID.Value, argument.DESCRIPTION, argument.SC_VALUE);

				// The response is mapped from the returned DTO before SaveChanges is called.
				sampleResponse = ops.GetSampleResponse(sampleDTO);

				businessFactory.SaveChanges();
			}

			return Ok(sampleResponse);
		}


		/// <summary>
		/// Creates a new sample in LIMS system based on the given parameters.
		/// </summary>
		[HttpPost]
		[ODataRoute("CreateSampleByShortDescription")]
		public IHttpActionResult CreateSampleByShortDescription(CreateSampleByShortDescArgument argument)
		{
			if (!ModelState.IsValid)
			{
				return BadRequest(Helpers.ValidationHelpers.GetValidationErrors(ModelState));
			}

			SampleResponse sampleResponse = new SampleResponse();

			using (var businessFactory = CreateBusinessObjectFactory())
			{
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.CreateSample //106
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var ops = new RndvScOperations();

				// Same flow as CreateSampleBySampleTypeId, but the Create overload taking the
				// short description selects the sample type.
				var sampleDTO = ops.Create(businessFactory,argument.SHORT_DESC ,argument.DESCRIPTION, argument.SC_VALUE);

				sampleResponse = ops.GetSampleResponse(sampleDTO);

				businessFactory.SaveChanges();
			}

			return Ok(sampleResponse);
		}

		/// <summary>
		/// Adds a new attribute to the given sample.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSc({sc})/AddAttribute")]
		public IHttpActionResult AddAttribute([FromODataUri] decimal SC, NewAttribute newAttribute)
		{
            // Stays null if the authorization check returns early; it is only returned after a
            // successful save.
            NewAttributeResult newattResult = null;

			using (var businessFactory = CreateBusinessObjectFactory())
			{
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.UpdateSample // 111
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var operations = new RndvScOperations();
				// Only the SC key is passed; looking up the sample happens inside
				// AddAttributeToSample.
				newattResult = operations.AddAttributeToSample(businessFactory, SC, newAttribute);

				businessFactory.SaveChanges();
			}
            
            return Ok(newattResult);
		}

		/// <summary>
		/// Updates an attribute of the given sample.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSc({sc})/UpdateAttribute")]
		public IHttpActionResult UpdateAttribute([FromODataUri] decimal SC, AttributeValue attribute)
		{
			using (var businessFactory = CreateBusinessObjectFactory())
			{
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.UpdateSample // 111
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var operations = new RndvScOperations();

				// False means the attribute was not found; the request then returns 400 and
				// SaveChanges is skipped, so nothing is persisted.
				bool isUpdated = operations.UpdateSampleAttribute(businessFactory, SC, attribute);

				if (!isUpdated)
				{
					return BadRequest("The attribute was not found!");
				}

				businessFactory.SaveChanges();
			}

			// if all operations above completed successfully > SUCCESS
			return Ok("Update succeeded");
		}

		/// <summary>
		/// Removes an attribute of the given sample.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSc({sc})/RemoveAttribute")]
		public IHttpActionResult RemoveAttribute([FromODataUri] decimal SC, AttributeToRemove attribute)
		{
			using (var businessFactory = CreateBusinessObjectFactory())
			{
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.UpdateSample // 111
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var operations = new RndvScOperations();

				// As in UpdateAttribute, a false result returns 400 before SaveChanges, leaving
				// the sample unchanged.
				bool isRemoved = operations.RemoveSampleAttribute(businessFactory, SC, attribute);

				if (!isRemoved)
				{
					return BadRequest("The attribute was not found!");
				}

				businessFactory.SaveChanges();
			}

			return Ok("Attribute removed successfully");
		}

		/// <summary>
		/// Retrieves a list of available statuses taking the current status and workflow into account.
		/// </summary>
		[HttpGet]
		[ODataRoute("RndvSc({sc})/GetNextAvailableStatuses")]
		public IHttpActionResult GetNextAvailableStatuses([FromODataUri] decimal SC)
		{
			// get the caller to the inner scope
			var caller = new { SC = SC };

			// An SC of 0 is treated as a missing key and throws an ApplicationException instead of
			// returning an HTTP result.
			if (caller.SC == 0)
			{
				throw new ApplicationException(@"Some parameters might be missing, this action must have ");
			}

			using (IEventAwareObjectFactory businessFactory = this.CreateBusinessObjectFactory())
			{
				// Listing statuses is checked against the GetSampleStatuses topic rather than
				// UpdateSample.
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.GetSampleStatuses //107
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				// The sample is looked up through the base controller's GetInternal query; the
				// anonymous caller object supplies SC to the lambda, and a null result is passed
				// on as it is.
				var parentSample = this.GetInternal(businessFactory).FirstOrDefault(x => x.SC == caller.SC);

				// This action only reads, so no SaveChanges follows.
				List<StatusTransitionDTO> result = new NextAvailableStatuses().GetNextAvailableStatuses(businessFactory, parentSample);

				// The status transition DTOs are mapped into the public next-status model before
				// being returned.
				return Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(result));
			}
		}

		/// <summary>
		/// Changes the status of a Sample.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSc({sc})/ChangeStatus")]
		public IHttpActionResult ChangeStatus([FromODataUri] decimal SC, RALSATO.Models.NextStatus nextStatus)
		{
			// get the caller to the inner scope
			var caller = new { SC = SC };

			// A nonzero SC, a request body and a StatusTo value are all required; a missing one
			// throws rather than returning 400.
			if (caller.SC == 0 || nextStatus == null || !nextStatus.StatusTo.HasValue)
			{
				throw new ApplicationException(@"Some parameters might be missing, this action must have ");
			}

			using (IEventAwareObjectFactory businessFactory = this.CreateBusinessObjectFactory())
			{
				// Changing the status is authorized under the UpdateSample topic, the same right
				// used for attribute edits.
				string brokenFARorLicenseName = FARAndLicenseCheck(
					businessFactory,
					RnD.Common.Enums.FunctionalAccessRights.APPLIC.GenericIntegration,
					RnD.Common.Enums.FunctionalAccessRights.FEATURE.Sample,
					RnD.Common.Enums.FunctionalAccessRights.TOPIC.UpdateSample // 111
					);

				if (!string.IsNullOrEmpty(brokenFARorLicenseName))
				{
					return Unauthorized(brokenFARorLicenseName);
				}

				var parentSample = this.GetInternal(businessFactory).FirstOrDefault(x => x.SC == caller.SC);

				// StatusTo is converted to decimal for StatusModifier, e.g. a StatusTo of 5 is
				// passed as 5m, together with the caller's comment.
				new StatusModifier().ChangeStatus(businessFactory, parentSample, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);

				businessFactory.SaveChanges();
			}

			return Ok("Status change succeeded");
		}

	}
}
