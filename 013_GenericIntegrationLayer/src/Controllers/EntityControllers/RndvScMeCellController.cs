using RALSATO.Common;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Common.Enums;
using RnD.Model;
using RnD.Model.EF;
using System;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web.Http;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// Exposes a method cell addressed by an eight-part key (SC, PG, PGNODE, PA, PANODE, ME,
    /// MENODE, CELL); every action below needs all eight route values.
    /// </summary>
    public class RndvScMeCellController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCell>
    {
        // POST: odata/RndvScMeCell(8)/Update
		// Content-Type = application/json
		// body { "Name": "Formula", "Value": "=10+20330"}
		[HttpPost]
        [ODataRoute("RndvScMeCell({sc},{pg},{pgnode},{pa},{panode},{me},{menode},{cell})/Update")]
        public IHttpActionResult Update([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE, [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, [FromODataUri] decimal ME, [FromODataUri] decimal MENODE, [FromODataUri] decimal CELL, Delta<UpdateScMeCellArguments> arguments)
        {
			// Validate the model state
			if (!ModelState.IsValid)
			{
				return BadRequest(ModelState);
			}

			// The unit of work is disposed on every return path, including the early rejections,
			// so nothing is saved unless SaveChanges is reached.
			using (var uow = CreateBusinessObjectFactory())
			{
				// check userrights
				var checkresult = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.DIRECTDATAENTRY, FunctionalAccessRights.FEATURE.MDETezDaDe, FunctionalAccessRights.TOPIC.Module_ASPDATGILDEF_RALSATO_UpdateCell);
				// A non-empty result from FARAndLicenseCheck is the rejection message; an empty or
				// null one means the caller may proceed.
				if (!string.IsNullOrEmpty(checkresult))
				{
					return Unauthorized(checkresult);
				}

				RndvScMeCellOperations meCellOperations = new RndvScMeCellOperations();

				var cell = meCellOperations.GetMethodCell(uow, SC, PG, PGNODE, PA, PANODE, ME, MENODE, CELL);

				if (cell == null)
				{
					return NotFound("Method Cell can not be found");
				}

				// Only fields set in the Delta are meant to reach the cell; the update is
				// persisted by the SaveChanges call that follows.
				meCellOperations.Update(uow, cell, arguments);
				// commit our changes
				uow.SaveChanges(null, true);
			}
			return Ok("Update succeeded");
		}

		// POST: odata/RndvScMeCell(123)/UploadNewDocuments
		// Upload new Documents and links them to the Method Cell
		[HttpPost]
		[ODataRoute("RndvScMeCell({sc},{pg},{pgnode},{pa},{panode},{me},{menode},{cell})/UploadNewDocuments")]
		public async Task<IHttpActionResult> UploadNewDocumentsAsync([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE, [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, [FromODataUri] decimal ME, [FromODataUri] decimal MENODE, [FromODataUri] decimal CELL)
		{
			// when uploading documents, we need an new version of the method cell when a method cell is not checked out
			// as new version throws an old version away, we always use -1 to avoid loosing old versions!
			var useVersion = -1;

			// Non-multipart requests are rejected before any access check or database work
			// happens.
			if (Request.Content.IsMimeMultipartContent())
			{
				// prepare response object
				var response = new ExistingDocumentsArguments();

				// Any failure while reading files, creating documents or saving becomes a 400
				// carrying the exception message, and nothing is committed.
				try
				{
					using (var uow = CreateBusinessObjectFactory())
					{
						// check userrights
						var checkresult = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.DIRECTDATAENTRY, FunctionalAccessRights.FEATURE.MDETezDaDe, FunctionalAccessRights.TOPIC.Module_ASPDATGILDEF_RALSATO_UpdateCell);
						if (!string.IsNullOrEmpty(checkresult))
						{
							return Unauthorized(checkresult);
						}
						// Uploading needs two rights: cell data entry and document dropbox access;
						// both must pass before the cell is loaded.
						checkresult = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.DESIGNASSISTANT, FunctionalAccessRights.FEATURE.COCF, FunctionalAccessRights.TOPIC.Dropbox_Documents);
						if (!string.IsNullOrEmpty(checkresult))
						{
							return Unauthorized(checkresult);
						}
						var meCellOperations = new RndvScMeCellOperations();

						// get Method Cell before update
						var newMethodCell = meCellOperations.GetMethodCellLazy(uow, SC, PG, PGNODE, PA, PANODE, ME, MENODE, CELL);

						// Only the first load is null-checked; the second load uses the same key
						// and is kept unchanged so AssignDocuments can compare before and after.
						if (newMethodCell == null)
						{
							return NotFound("Method Cell can not be found");
						}

						// get Method Cell before update
						var oldMethodCell = meCellOperations.GetMethodCellLazy(uow, SC, PG, PGNODE, PA, PANODE, ME, MENODE, CELL);

						// Call the function to get the HTTP request documents
						var documents = await DocumentHelpers.GetHttpRequestDocumentsAsync(Request);

						// An empty upload adds no documents but still runs AssignDocuments and
						// SaveChanges, and returns an empty document list.
						foreach (var document in documents)
						{
							// get document
							var doc = DocumentHelpers.GetDocument(uow, document);

							// we need to use default here, because SSDT wants a new version,
							// but any supplied version is wrong
							var newDoc = uow.Document.CreateNewDocument(doc.Name, doc.Data, doc.ToolTip, null, null);
							// throw old versions away, keep current non-checkedout version
							newDoc.Version = useVersion;

							// add to list of documents that are going to be added to the Method Cell
							newMethodCell.DocumentHeaders.Add(newDoc);

							// return the ID and Version of the new document
							response.Documents.Add(new DocumentArguments((decimal)newDoc.ID, (decimal)newDoc.Version));
						}

						// No other archive object is changed so transfer is not necessary
						meCellOperations.AssignDocuments(uow, newMethodCell, oldMethodCell);

						// commit our changes
						uow.SaveChanges(null, true);
					}
				}
				catch(Exception ex)
				{
					return BadRequest("An error occurred: " + ex.Message);
				}
				// return result
				return Ok(response);
			}
			return BadRequest("Invalid file content.");
		}

		// Post: odata/RndvScMeCell(123)/UploadExistingDocuments
		// Links existing Documents and links them to the Method Cell
		[HttpPost]
		[ODataRoute("RndvScMeCell({sc},{pg},{pgnode},{pa},{panode},{me},{menode},{cell})/UploadExistingDocuments")]
		public IHttpActionResult UploadExistingDocuments([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE, [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, [FromODataUri] decimal ME, [FromODataUri] decimal MENODE, [FromODataUri] decimal CELL, ExistingDocumentsArguments argument)
		{
			// A missing or unparsable body binds to null and is rejected before the access checks
			// run.
			if (argument == null)
			{
				return BadRequest("Missing arguments!");
			}

			using (var uow = CreateBusinessObjectFactory())
			{
				// check userrights
				var checkresult = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.DIRECTDATAENTRY, FunctionalAccessRights.FEATURE.MDETezDaDe, FunctionalAccessRights.TOPIC.Module_ASPDATGILDEF_RALSATO_UpdateCell);
				if (!string.IsNullOrEmpty(checkresult))
				{
					return Unauthorized(checkresult);
				}
				// Linking existing documents needs the add-existing-document dropbox right rather
				// than the upload right.
				checkresult = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.DESIGNASSISTANT, FunctionalAccessRights.FEATURE.COCF, FunctionalAccessRights.TOPIC.Dropbox_Addexistingdocument);
				if (!string.IsNullOrEmpty(checkresult))
				{
					return Unauthorized(checkresult);
				}

				var meCellOperations = new RndvScMeCellOperations();

				// get Method Cell before update
				var newMethodCell = meCellOperations.GetMethodCellLazy(uow, SC, PG, PGNODE, PA, PANODE, ME, MENODE, CELL);

				if (newMethodCell == null)
				{
					return NotFound("Method Cell can not be found");
				}

				// get Method Cell before update
				var oldMethodCell = meCellOperations.GetMethodCellLazy(uow, SC, PG, PGNODE, PA, PANODE, ME, MENODE, CELL);

				// Get existing documents
				var documentOperations = new RndvDcOperations();
				// Documents are resolved from the IDs and versions in the request; only what this
				// call returns is linked to the cell.
				var documents = documentOperations.GetDocumentHeadersWithEssentialData(uow, argument.Documents);
				// add them to method cell
				newMethodCell.DocumentHeaders.AddRange(documents);

				// No other archive object is changed so transfer is not necessary
				meCellOperations.AssignDocuments(uow, newMethodCell, oldMethodCell);

				// commit our changes
				uow.SaveChanges(null, true);

				return Ok("Upload succeeded");
			}
		}
	}
}
