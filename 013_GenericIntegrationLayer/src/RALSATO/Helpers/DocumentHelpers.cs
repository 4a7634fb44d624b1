/*
 * Reads a multipart HTTP request body into in-memory parts, then turns one part into a DocumentDTO
 * after checking it against the General document type. A caller first gets the parts from
 * GetHttpRequestDocumentsAsync, then passes each part to GetDocument together with a factory.
 * GetDocument needs the part to carry Content-Disposition and Content-Type headers.
 */
namespace RALSATO.Helpers
{
    using Newtonsoft.Json;
    using RnD.BusinessLayer.Interfaces.Factory;
    using RnD.BusinessLayer.Interfaces.Model;
    using RnD.Common.Enums;
    using System;
    using System.Collections.ObjectModel;
    using System.Net.Http;
    using System.Net.Http.Headers;
    using System.Threading.Tasks;

    public static class DocumentHelpers
    {
        public static async Task<Collection<HttpContent>> GetHttpRequestDocumentsAsync(HttpRequestMessage request)
        {
            // The memory provider buffers every part of the body in memory, so each returned
            // HttpContent can still be read afterwards.
            var stream = new MultipartMemoryStreamProvider();
            await request.Content.ReadAsMultipartAsync(stream);
            return stream.Contents;
        }

        public static DocumentDTO GetDocument(IEventAwareObjectFactory uow, HttpContent document)
        {
            DocumentDTO lDocument;
            int lVersion = -99;

            //Get file information from http header for current document
            string fileName = document.Headers.ContentDisposition.FileName.Replace("\"", string.Empty);
            // GetExtension returns only the last segment, so "report.final.pdf" gives ".pdf" and
            // then "pdf". A name with no dot gives an empty string.
            string extension = System.IO.Path.GetExtension(fileName).Replace(".", string.Empty);

            var fileContentType = document.Headers.ContentType.MediaType;

            // The whole part is read by blocking on the task, and its byte count is the length
            // passed to the size check.
            byte[] fileContent = document.ReadAsByteArrayAsync().Result;
            long? fileContentLength = fileContent.LongLength;

            //Upload document
            DocumentTypeDTO lDocumentType = uow.Document.GetDocumentTypeByDescription(RnD.Common.Enums.DocumentType.General.GetDescription());
            if (lDocumentType == null)
            {
                throw new Exception("The 'GeneralDocs' Document Type is not defined in the system!");
            }
            else
            {
                // A zero result means the extension is not allowed for this document type. Any
                // other value is the extension group ID that the size check needs.
                decimal extGroupID = uow.Document.VerifyExtension(lDocumentType.ID.Value, extension);
                if (extGroupID == 0)
                {
                    var message = string.Format("Extension '{0}' is not supported for the selected Document Type!", extension);
                    throw new Exception(message);
                }
                else
                {
                    // No result of this call is read here, so the DTO is built unless the call
                    // throws.
                    uow.Document.VerifyExtensionSize(fileContentLength, extGroupID);

                    // ToolTip holds the part's MIME type, and Name holds the file name with its
                    // quotes stripped.
                    lDocument = new DocumentDTO()
                    {
                        Name = fileName,
                        Data = fileContent,
                        Version = lVersion,
                        ToolTip = fileContentType
                    };
                }
            }
            return lDocument;
        }
    }
}
