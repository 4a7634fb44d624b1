/*
 * Exposes OData actions on RndvScIi entities keyed by SC, IC, ICNODE, II and IINODE: a partial
 * update and two ways to attach documents. Every action checks the RND integration EDIT right
 * through FARAndLicenseCheck. The document actions also check the ENTERPRISE documents right,
 * using the WEB topic for multipart uploads and the MIDDLEWARE topic for linking existing
 * documents. Both document actions load the entity twice with GetInfoFieldLazy, add headers only
 * to the first result, and pass both results to AssignDocuments before SaveChanges. New uploads
 * create documents from the multipart body and report each one's ID and Version, while existing
 * uploads add headers that RndvDcOperations looks up from the supplied list.
 */
using System.Net.Http;
using System.Threading.Tasks;
using System.Web.Http;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Common.Enums;
using RnD.Model;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScIiController : EntityODataController<RndvScOpenFARAuthorizer, RndvScIi>
    {
        /// <summary>
        /// The Delta holds only the UpdateIiArguments properties the client sent; it goes to
        /// RndvScIiOperations.Update with the entity found by GetInfoField.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvScIi({sc},{ic},{icnode},{ii},{iinode})/Update")]
        public IHttpActionResult Update([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE,
            [FromODataUri] decimal II, [FromODataUri] decimal IINODE,
            Delta<UpdateIiArguments> arguments)
        {
            using (var uow = CreateBusinessObjectFactory())
            {
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                    FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                var operations = new RndvScIiOperations();
                var updateEntity = operations.GetInfoField(uow, SC, IC, ICNODE, II, IINODE);

                if (updateEntity == null)
                {
                    return NotFound("Info Field can not be found.");
                }

                operations.Update(uow, updateEntity, arguments);
                uow.SaveChanges();
            }

            return Ok("Update succeeded");
        }

        [HttpPost]
        [ODataRoute("RndvScIi({sc},{ic},{icnode},{ii},{iinode})/UploadNewDocuments")]
        public async Task<IHttpActionResult> UploadNewDocumentsAsync([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE,
            [FromODataUri] decimal II, [FromODataUri] decimal IINODE)
        {
            // Every document created by one request gets this Version, so each response entry
            // reports -1.
            int version = -1;

            // Bodies that are not multipart are rejected before any access check or database work.
            if (Request.Content.IsMimeMultipartContent())
            {
                var response = new ExistingDocumentsArguments();

                // Access checks, body reading and saving all sit inside this try, so any exception
                // becomes a 400 carrying its message.
                try
                {
                    using (var uow = CreateBusinessObjectFactory())
                    {
                        var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                                                                          FunctionalAccessRights.TOPIC.EDIT);

                        if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                        {
                            return Unauthorized(activeUniqueAccessRights);
                        }

                        var documentAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.ENTERPRISE, FunctionalAccessRights.FEATURE.DOCUMENTS,
                                                                      FunctionalAccessRights.TOPIC.WEB);

                        if (!string.IsNullOrEmpty(documentAccessRights))
                        {
                            return Unauthorized(documentAccessRights);
                        }

                        var infoFieldOperations = new RndvScIiOperations();
                        var newInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SC, IC, ICNODE, II, IINODE);

                        if (newInfoField == null)
                        {
                            return NotFound("Info Field can not be found.");
                        }

                        // Loaded with the same call as newInfoField but given no added headers,
                        // then handed to AssignDocuments next to the modified copy.
                        var oldInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SC, IC, ICNODE, II, IINODE);

                        // The parts are read asynchronously while the factory is still open, and
                        // each one is turned into a document entity in the loop below.
                        var contents = await DocumentHelpers.GetHttpRequestDocumentsAsync(Request);

                        foreach (var document in contents)
                        {
                            var newDocument = DocumentHelpers.GetDocument(uow, document);

                            var documentDTO = uow.Document.CreateNewDocument(newDocument.Name, newDocument.Data, newDocument.ToolTip, null, null);
                            documentDTO.Version = version;
                            newInfoField.DocumentHeaders.Add(documentDTO);

                            // ID.Value and Version.Value are read right after creation and the
                            // Version assignment, pairing each new document's ID with -1.
                            response.Documents.Add(new DocumentArguments(documentDTO.ID.Value, documentDTO.Version.Value));
                        }

                        // Called once, after every uploaded document has been added to
                        // newInfoField's headers.
                        infoFieldOperations.AssignDocuments(uow, newInfoField, oldInfoField);
                        uow.SaveChanges();
                    }
                }
                catch (System.Exception ex)
                {
                    return BadRequest("An error occurred: " + ex.Message);
                }

                return Ok(response);
            }
            else
            {
                return BadRequest("Invalid file content.");
            }
        }

        [HttpPost]
        [ODataRoute("RndvScIi({sc},{ic},{icnode},{ii},{iinode})/UploadExistingDocuments")]
        public IHttpActionResult UploadExistingDocuments([FromODataUri] decimal SC, [FromODataUri] decimal IC, [FromODataUri] decimal ICNODE,
            [FromODataUri] decimal II, [FromODataUri] decimal IINODE, ExistingDocumentsArguments argument)
        {
            // A missing body returns 400 before the factory is opened or any access check runs.
            if (argument == null)
            {
                return BadRequest("Missing arguments!");
            }

            using (var uow = CreateBusinessObjectFactory())
            {
                var activeUniqueAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.INTEGRATION,
                    FunctionalAccessRights.TOPIC.EDIT);

                if (!string.IsNullOrEmpty(activeUniqueAccessRights))
                {
                    return Unauthorized(activeUniqueAccessRights);
                }

                // Linking existing documents checks the MIDDLEWARE topic, whereas
                // UploadNewDocumentsAsync checks WEB.
                var documentAccessRights = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.ENTERPRISE, FunctionalAccessRights.FEATURE.DOCUMENTS,
                                                                FunctionalAccessRights.TOPIC.MIDDLEWARE);

                if (!string.IsNullOrEmpty(documentAccessRights))
                {
                    return Unauthorized(documentAccessRights);
                }

                var infoFieldOperations = new RndvScIiOperations();
                var newInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SC, IC, ICNODE, II, IINODE);

                if (newInfoField == null)
                {
                    return NotFound("Info Field can not be found.");
                }

                var oldInfoField = infoFieldOperations.GetInfoFieldLazy(uow, SC, IC, ICNODE, II, IINODE);
                var documentOperations = new RndvDcOperations();

                // Headers are looked up for the entries in argument.Documents and appended to the
                // loaded entity.
                newInfoField.DocumentHeaders.AddRange(documentOperations.GetDocumentHeadersWithEssentialData(uow, argument.Documents));

                infoFieldOperations.AssignDocuments(uow, newInfoField, oldInfoField);
                uow.SaveChanges();

                return Ok("Upload succeeded");
            }
        }
    }
}
