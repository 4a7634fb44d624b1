/*
 * Three POST actions act on one info field, addressed by five decimal keys (RQ, IC, ICNODE, II,
 * IINODE): a partial update, an upload of new documents from a multipart body, and the attachment
 * of existing documents by ID and version. Each action opens a unit of work from
 * CreateBusinessObjectFactory and runs FARAndLicenseCheck, returning Unauthorized with its message
 * when that result is not empty. It then loads the field through RndvRqIiOperations, changes it,
 * and calls SaveChanges(null, true) before the unit of work is disposed. Both document actions
 * load the field twice: one copy receives the new headers and the other stays as loaded, and
 * AssignDocuments gets both.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Net.Http;
using System.Threading.Tasks;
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
using System.Web.Http.ModelBinding;
using Microsoft.AspNet.OData.Builder;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.BusinessLayer.Interfaces.Documents;
using System.Collections.ObjectModel;
using RALSATO.Common.Models;
using Microsoft.AspNet.OData.Extensions;
using RnD.Model;
using RALSATO.Helpers;
using System.Reflection;
using Microsoft.OData.Edm;
using Microsoft.OData;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{    
    /// <summary>
    /// Apart from the three actions below, the controller's behaviour comes from the
    /// EntityODataController base, closed over RndvRqIi and RndvRqOpenFARAuthorizer.
    /// </summary>
    public class RndvRqIiController : EntityODataController<RndvRqOpenFARAuthorizer, RndvRqIi>
    {
        /// <summary>
        /// Update an INFOFIELD.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <param name="II"></param>
        /// <param name="IINODE"></param>
        /// <param name="arguments">Arguments are: 
        /// <ul>
        /// <li>ERPID</li> 
        /// <li>SHORTLABEL</li> 
        /// <li>CUSTOMMDTEXT</li> 
        /// <li>LONGLABEL</li> 
        /// </ul>
        /// .</param>
        /// <returns></returns>
        [HttpPost]
        [ODataRoute("RndvRqIi({rq},{ic},{icnode},{ii},{iinode})/Update")]
        public IHttpActionResult Update([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, [FromODataUri]decimal II, [FromODataUri]decimal IINODE, Delta<UpdateIiArguments> arguments)
        {
            // The using block disposes the unit of work on every exit, including the early
            // Unauthorized and NotFound returns, which leave SaveChanges uncalled.
            using (var unitOfWork = CreateBusinessObjectFactory())
            {
                // A null or empty result means access is granted; any other string is the reason
                // for refusal. Here the INFOCARD topic is checked under REQUESTFULFILLMENT.
                string error = FARAndLicenseCheck(unitOfWork, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                var entityOperations = new RndvRqIiOperations();
                // All five key parts must match; a null result becomes a 404 with no changes made.
                var updatableEntity = entityOperations.GetInfoField(
                    unitOfWork,
                    RQ,
                    IC,
                    ICNODE,
                    II,
                    IINODE);

                if (updatableEntity == null)
                    return NotFound("Info Field can not be found.");


                //Update the fields with the given values.
                entityOperations.Update<UpdateIiArguments, IInfoField>(unitOfWork, updatableEntity, arguments);
                // arguments is an OData Delta, which records which properties the request body
                // set. The changes that Update applies are committed only by this call.
                unitOfWork.SaveChanges(null, true);
            }
            // Reached only if SaveChanges returns; an exception from it propagates instead of
            // producing this response.
            return Ok("Update succeeded");
        }

        /// <summary>
        /// Upload multiple new documents which will be assigned to an attribute system.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <param name="II"></param>
        /// <param name="IINODE"></param>
        /// <returns></returns>
        [HttpPost]
        [ODataRoute("RndvRqIi({rq},{ic},{icnode},{ii},{iinode})/UploadNewDocuments")]
        public async Task<IHttpActionResult> UploadNewDocumentsAsync([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, [FromODataUri]decimal II, [FromODataUri]decimal IINODE)
        {

            // Every document created below gets this version of -1, and the same value is reported
            // back in the response.
            int version = -1;

            // Only multipart bodies are processed. Any other body gets a 400 before a unit of work
            // is opened or any rights are checked.
            if (Request.Content.IsMimeMultipartContent())
            {
                // Collects an ID and version pair for each created document; it becomes the
                // response body on success.
                var response = new ExistingDocumentsArguments();

                // Any exception in this block, whether from the helpers, CreateNewDocument or
                // SaveChanges, becomes a 400 carrying the exception message. The Unauthorized and
                // NotFound returns pass through unchanged.
                try
                {
                    using (var uow = CreateBusinessObjectFactory())
                    {

                        string error = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.INFOCARD);
                        if (!string.IsNullOrEmpty(error))
                            return Unauthorized(error);

                        // Both rights are required: INFOCARD under REQUESTFULFILLMENT, then ADDDOC
                        // under ADDDOC. The first one that fails ends the request.
                        error = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.ADDDOC, FunctionalAccessRights.TOPIC.ADDDOC);
                        if (!string.IsNullOrEmpty(error))
                            return Unauthorized(error);

                        var infoFieldOperations = new RndvRqIiOperations();

                        // This copy is the one that receives the new document headers.
                        var newInfoField = infoFieldOperations.GetInfoFieldLazy(
                            uow,
                            RQ,
                            IC,
                            ICNODE,
                            II,
                            IINODE);

                        if (newInfoField == null)
                            return NotFound("Info Field can not be found.");

                        // A second load with the same keys is kept unchanged as the before state
                        // for AssignDocuments. It comes after the null check on the first copy and
                        // is not checked itself.
                        var oldInfoField = infoFieldOperations.GetInfoFieldLazy(
                            uow,
                            RQ,
                            IC,
                            ICNODE,
                            II,
                            IINODE);

                        // Reads the multipart parts asynchronously; each HttpContent is treated as
                        // one document.
                        Collection<HttpContent> httpContentList = await RALSATO.Helpers.DocumentHelpers.GetHttpRequestDocumentsAsync(Request);

                        foreach (HttpContent httpContent in httpContentList)
                        {
                            DocumentDTO doc = RALSATO.Helpers.DocumentHelpers.GetDocument(uow, httpContent);

                            // CreateNewDocument uses the name, data and tooltip that GetDocument
                            // extracted from the part.
                            DocumentDTO newDocumentDto = uow.Document.CreateNewDocument(doc.Name, doc.Data, doc.ToolTip);
                            newDocumentDto.Version = version;

                            newInfoField.DocumentHeaders.Add(newDocumentDto);

                            // ID and Version are read with .Value. Version was set just above, but
                            // a null ID would throw InvalidOperationException, which the catch
                            // turns into a 400.
                            response.Documents.Add(new DocumentArguments(newDocumentDto.ID.Value, newDocumentDto.Version.Value));
                        }

                        // AssignDocuments compares the copy with added headers against the
                        // untouched copy; what it changes is committed only by the next line.
                        infoFieldOperations.AssignDocuments(uow, newInfoField, oldInfoField);

                        // The save comes after the loop, so documents from every part are
                        // committed together. A failure in any part skips this call and goes to
                        // the catch.
                        uow.SaveChanges(null, true);
                    }
                }
                catch (Exception ex)
                {
                    return BadRequest("An error occurred: " + ex.Message);
                }

                // For example, uploading two files returns two Documents entries, each with its
                // new ID and version -1.
                return Ok(response);
            }
            else
            {
                return BadRequest("Invalid file content.");
            }
        }



        /// <summary>
        /// Upload multiple existing documents which will be assigned to an attribute system.
        /// </summary>
        /// <param name="RQ"></param>
        /// <param name="IC"></param>
        /// <param name="ICNODE"></param>
        /// <param name="II"></param>
        /// <param name="IINODE"></param>
        /// <param name="argument">Arguments are:          
        /// <ul> 
        /// <li>docId</li> 
        /// <li>version</li> 
        /// </ul>
        /// .
        /// </param>
        /// <returns></returns>
        [HttpPost]
        [ODataRoute("RndvRqIi({rq},{ic},{icnode},{ii},{iinode})/UploadExistingDocuments")]
        public IHttpActionResult UploadExistingDocuments([FromODataUri]decimal RQ, [FromODataUri]decimal IC, [FromODataUri]decimal ICNODE, [FromODataUri]decimal II, [FromODataUri]decimal IINODE, ExistingDocumentsArguments argument)
        {
            // A missing body binds to null and gets a 400 before any unit of work is created.
            if (argument == null)
                return BadRequest("Missing arguments!");

            using (var uow = CreateBusinessObjectFactory())
            {

                // Unlike the other two actions, this one checks the REQUEST topic under
                // REQUESTFULFILLMENT and then ADDDOCUPL under ADDDOC.
                string error = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.REQUESTFULFILLMENT, FunctionalAccessRights.TOPIC.REQUEST);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                error = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.ADDDOC, FunctionalAccessRights.TOPIC.ADDDOCUPL);
                if (!string.IsNullOrEmpty(error))
                    return Unauthorized(error);

                var infoFieldOperations = new RndvRqIiOperations();

                InfoFieldFullDTO newInfoField = infoFieldOperations.GetInfoFieldLazy(
                    uow,
                    RQ,
                    IC,
                    ICNODE,
                    II,
                    IINODE);

                if (newInfoField == null)
                    return NotFound("Info Field can not be found.");

                InfoFieldFullDTO oldInfoField = infoFieldOperations.GetInfoFieldLazy(
                    uow,
                    RQ,
                    IC,
                    ICNODE,
                    II,
                    IINODE);

                var rndvDcOperations = new RndvDcOperations();

                // argument.Documents has the same ExistingDocumentsArguments shape that
                // UploadNewDocumentsAsync returns, so that output can be sent here. The resulting
                // headers are appended only to the new copy.
                newInfoField.DocumentHeaders.AddRange(rndvDcOperations.GetDocumentHeadersWithEssentialData(uow, argument.Documents));

                // Same before-and-after pairing as in the upload of new documents; the save below
                // commits the result.
                infoFieldOperations.AssignDocuments(uow, newInfoField, oldInfoField);

                uow.SaveChanges(null, true);
            }
            // Returns only a success text, with no document IDs.
            return Ok("Upload succeeded");
        }
    }
}
