/*
 * Handles POST actions on one spreadsheet info-field row, addressed by six decimal key parts:
 * editing the row, attaching new or existing documents, and changing its BOM, component list and
 * parameter spec set grid. Every action opens a unit of work from CreateBusinessObjectFactory and
 * runs FARAndLicenseCheck against it. It then hands the work to an operations class and calls
 * SaveChanges before the unit of work is disposed. Any early return inside the using block skips
 * SaveChanges, so a refused or not-found request writes nothing.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;
using System.Web.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using Ninject;
using RnD.Common.Enums;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData.Formatter;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Utilities;
using Newtonsoft.Json.Linq;
using RALSATO.Helpers;



namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSpIiController : EntityODataController<RndvSpOpenFARAuthorizer, RnD.Model.EF.RndvSpIi>
    {
        #region Info-Field Operations
		/// <summary>
		/// Applies a partial update: the body binds to Delta&lt;UpdateIiArguments&gt;, which
		/// records only the properties the client sent, and is passed as is to
		/// RndvSpIiOperations.Update.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/Update")]
		public IHttpActionResult Update([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE, Delta<UpdateIiArguments> arguments)
		{
			using (var uow = CreateBusinessObjectFactory())
			{
				// A null or empty result means access is granted; any text is the refusal reason
				// sent back with Unauthorized before anything is read or written.
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				var operation = new RndvSpIiOperations();
				// GetInfoField takes SP_VERSION last, not second as in the route, and uses all six
				// key parts; a null result ends the request with 404 and no save.
				var infofield = operation.GetInfoField(uow, SP, IC, ICNODE, II, IINODE, SP_VERSION);
				if (infofield == null)
				{
					return NotFound("Info Field can not be found.");
				}
				operation.Update(uow, infofield, arguments);
				// Runs only after Update returns; an exception from either call leaves this action
				// uncaught and nothing is saved.
				uow.SaveChanges();
			}

			return Ok("Update succeeded");

		}
        /// <summary>
        /// Reads files from a multipart body, stores each as a new document on the info field and
        /// answers with the ID and version of each document created, in upload order.
        /// </summary>
        [HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/UploadNewDocuments")]
		public async Task<IHttpActionResult> UploadNewDocumentsAsync([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION,
			[FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE)
		{
			// Every document created below is stamped with this -1 version, and the same value is
			// echoed back in the response as a decimal.
			int versionNo = -1;
			// A non-multipart request skips all access checks and database work and falls through
			// to the 400 at the end.
			if (Request.Content.IsMimeMultipartContent())
			{
                // Filled inside the loop but returned only after the using block has saved and
                // been disposed.
                ExistingDocumentsArguments response = new ExistingDocumentsArguments();

                // Any exception from reading the body, creating documents or SaveChanges becomes a
                // 400 carrying the exception message; the Unauthorized and NotFound returns inside
                // the try are ordinary returns and pass through unchanged.
                try
				{
					using (var uow = CreateBusinessObjectFactory())
					{
						var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
						if (!string.IsNullOrEmpty(errorPermission))
						{
							return Unauthorized(errorPermission);
						}
						// A second right from the regulatory area, with the regulations topic, is
						// needed on top of the spreadsheet right; both checks must pass.
						var errorPermission1 = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_ICID_REGULATORY, FunctionalAccessRights.FEATURE_ICID_REGULATION, FunctionalAccessRights.TOPIC_ICID_REGULATORY_REGULATIONS);
						if (!string.IsNullOrEmpty(errorPermission1))
						{
							return Unauthorized(errorPermission1);
						}
						var infoFieldOperations = new RndvSpIiOperations();
						// The lazy lookup keys on SP, ICNODE, II and SP_VERSION only; IC and
						// IINODE from the route are not passed.
						var newInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SP, ICNODE, II, SP_VERSION);
						if (newInfoField == null)
						{
							return NotFound("Info Field can not be found.");
						}
						// A second lookup with the same key, made before any header is added, is
						// handed to AssignDocuments together with the first.
						var oldInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SP, ICNODE, II, SP_VERSION);
						// The body is parsed only after the permission checks and the info-field
						// lookup, so rejected requests never read the uploaded files.
						var documents = await DocumentHelpers.GetHttpRequestDocumentsAsync(Request);

						foreach (var document in documents)
						{
							var doc = DocumentHelpers.GetDocument(uow, document);
							// Each uploaded part goes through DocumentHelpers.GetDocument, and its
							// name, data and tooltip then feed CreateNewDocument within this unit
							// of work.
							var newDoc = uow.Document.CreateNewDocument(doc.Name, doc.Data, doc.ToolTip);
							newDoc.Version = versionNo;
							newInfoField.DocumentHeaders.Add(newDoc);
							// ID.Value needs CreateNewDocument to have set an ID; a null ID throws
							// here, the catch turns it into a 400, and SaveChanges is never
							// reached.
							response.Documents.Add(new DocumentArguments(newDoc.ID.Value, (decimal)newDoc.Version));
						}
						// Called once, after every header is attached; an upload with no files
						// still reaches this call and SaveChanges.
						infoFieldOperations.AssignDocuments(uow, newInfoField, oldInfoField);

						uow.SaveChanges();
					}
				}

				catch (Exception ex)
				{
					return BadRequest("An error occurred: " + ex.Message);
				}
				return Ok<ExistingDocumentsArguments>(response);
			}

			return BadRequest("Invalid file content.");
		}
         /// <summary>
         /// Links documents that already exist, listed in the JSON body, to the info field. Checks
         /// and lookups run in the same order as the new-document upload, but no exception is
         /// caught here.
         /// </summary>
         [HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/UploadExistingDocuments")]
		public IHttpActionResult UploadExistingDocuments([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION,
			[FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE,
			ExistingDocumentsArguments argument)
		{
			// A missing body is rejected before any unit of work is opened or any access check
			// runs.
			if (argument == null) return BadRequest("Missing arguments!");
			using (var uow = CreateBusinessObjectFactory())
			{
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				// This regulatory check uses the synonyms topic, whereas the new-document upload
				// checks the regulations topic.
				var errorPermission1 = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_ICID_REGULATORY, FunctionalAccessRights.FEATURE_ICID_REGULATION, FunctionalAccessRights.TOPIC_ICID_REGULATORY_SYNONYMS);
				if (!string.IsNullOrEmpty(errorPermission1))
				{
					return Unauthorized(errorPermission1);
				}
				var infoFieldOperations = new RndvSpIiOperations();
				var newInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SP, ICNODE, II, SP_VERSION);
				if (newInfoField == null)
				{
					return NotFound("Info Field can not be found.");
				}
				var oldInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SP, ICNODE, II, SP_VERSION);
				var docOperations = new RndvDcOperations();
				// argument.Documents has the same type the new-document upload returns, so its
				// ID/version pairs can be sent back here; the matching headers are appended before
				// AssignDocuments is called with both lookups.
				newInfoField.DocumentHeaders.AddRange(docOperations.GetDocumentHeadersWithEssentialData(uow, argument.Documents));
				infoFieldOperations.AssignDocuments(uow, newInfoField, oldInfoField);
				uow.SaveChanges();
			}

			return Ok("Upload succeeded");
		}
        /// <summary>
        /// Builds a BOM for the info field from the body; RndvBomHeaderOperations receives the full
        /// six-part key in route order.
        /// </summary>
        [HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/CreateBom")]
		public IHttpActionResult CreateBom([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE,BomArguments argument)
		{
			if (argument == null) return BadRequest("Missing arguments!");
			using (var uow = CreateBusinessObjectFactory())
			{
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				var operation = new RndvBomHeaderOperations();
				operation.CreateBom(uow,SP,SP_VERSION,IC,ICNODE,II,IINODE,argument);
				uow.SaveChanges();

             }

			return Ok("Bom creation succeeded");
		}
        /// <summary>
        /// Clears the info field's BOM; with no body there is no argument check, only the
        /// spreadsheet access check before the work and save.
        /// </summary>
        [HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/ClearBom")]
		public IHttpActionResult ClearBom([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE)
		{
			using (var uow = CreateBusinessObjectFactory())
			{
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				var operation = new RndvBomHeaderOperations();
				operation.ClearBom(uow, SP, SP_VERSION, IC, ICNODE, II, IINODE);
				uow.SaveChanges();

			}

			return Ok("Bom clear succeeded");
		}
        /// <summary>
        /// Updates the info field's BOM from the body through RndvBomHeaderOperations, using the
        /// same key order and save step as CreateBom.
        /// </summary>
        [HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/UpdateBom")]
		public IHttpActionResult UpdateBom([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE,UpdateBomArguments arguments)
		{
			if (arguments == null) return BadRequest("Missing arguments!");
			using (var uow = CreateBusinessObjectFactory())
			{
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				var operation = new RndvBomHeaderOperations();
				operation.UpdateBom(uow,SP,SP_VERSION,IC,ICNODE,II,IINODE,arguments); 
				uow.SaveChanges();

            }

			return Ok("Bom update succeeded");
		}

		/// <summary>
		/// Replaces the info field's component list through RndvSpIiCompOperations with the
		/// six-part key and the body, then saves.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/UpdateComponents")]
		public IHttpActionResult UpdateComponents([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE, UpdateCompListArguments arguments)
		{
			if (arguments == null) return BadRequest("Missing arguments!");
			using (var uow = CreateBusinessObjectFactory())
			{
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				var operation = new RndvSpIiCompOperations();
				operation.UpdateComponentList(uow, SP, SP_VERSION, IC, ICNODE, II, IINODE, arguments);
				uow.SaveChanges();

			}

			return Ok("Component list update succeeded");
		}
		/// <summary>
		/// Updates the parameter spec set grid through ParameterSpecSetsGridOperations with the
		/// six-part key and the body, then saves.
		/// </summary>
		[HttpPost]
		[ODataRoute("RndvSpIi({sp}, {sp_version},{ic},{icnode},{ii},{iinode})/UpdatePPSG")]
		public IHttpActionResult UpdatePPSG([FromODataUri] decimal SP, [FromODataUri] decimal SP_VERSION, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE, [FromODataUri] decimal II, [FromODataUri] decimal IINODE, UpdateParameterSpecSetArguments arguments)
		{
			if (arguments == null) return BadRequest("Missing arguments!");
			using (var uow = CreateBusinessObjectFactory())
			{
				var errorPermission = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC_PROJECTSPREADSHEET, FunctionalAccessRights.FEATURE_PROJECTSPREADSHEET, FunctionalAccessRights.TOPIC_PROJECTSPREADSHEET);
				if (!string.IsNullOrEmpty(errorPermission))
				{
					return Unauthorized(errorPermission);
				}
				var operation = new ParameterSpecSetsGridOperations();
				operation.UpdatePPSG(uow, SP, SP_VERSION, IC, ICNODE, II, IINODE, arguments);
				uow.SaveChanges();

			}

			return Ok("PPSG update succeeded");
		}

		#endregion
	}
}
