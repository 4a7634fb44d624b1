/*
 * Builds OData error responses for the four status codes the API returns on failure. Each one
 * wraps the message in an ODataError whose ErrorCode is the ExceptionType value written as an
 * integer string.
 */
namespace GenericIntegrationLayer.Helpers
{
    using System.Net;
    using System.Net.Http;
    using RALSATO.Helpers;
    using Microsoft.AspNet.OData.Extensions;
    using Microsoft.OData;

    public class ResponseCreator
    {
        /// <summary>
        /// Bad requests default to HandledException, while internal errors and unauthorized
        /// responses default to UnhandledException.
        /// </summary>
        public static HttpResponseMessage BadRequest(HttpRequestMessage request, string message, ExceptionType exType = ExceptionType.HandledException)
        {
            return GetResponseMessage(request, HttpStatusCode.BadRequest, message, exType);
        }

        public static HttpResponseMessage InternalServerError(HttpRequestMessage request, string message, ExceptionType exType = ExceptionType.UnhandledException)
        {
            return GetResponseMessage(request, HttpStatusCode.InternalServerError, message, exType);
        }

        public static HttpResponseMessage Unauthorized(HttpRequestMessage request, string message, ExceptionType exType = ExceptionType.UnhandledException)
        {
            return GetResponseMessage(request, HttpStatusCode.Unauthorized, message, exType);
        }

        /// <summary>
        /// Not found is always reported as HandledException, and callers cannot change that.
        /// </summary>
        public static HttpResponseMessage NotFound(HttpRequestMessage request, string message)
        {
            return GetResponseMessage(request, HttpStatusCode.NotFound, message, ExceptionType.HandledException);
        }

        private static HttpResponseMessage GetResponseMessage(HttpRequestMessage request, HttpStatusCode statusCode,
            string message, ExceptionType code)
        {
            return request.CreateErrorResponse(statusCode, new ODataError { ErrorCode = ((int)code).ToString() ?? "", Message = message });
        }
    }
}
