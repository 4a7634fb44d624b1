/*
 * Produces a 401 Unauthorized response that carries a caller-chosen reason phrase and is linked
 * back to the originating request. ExecuteAsync completes synchronously.
 */
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;

namespace RnD.Security.Filters
{
    public class AuthenticationFailureResult : IHttpActionResult
    {
        public AuthenticationFailureResult(string reasonPhrase, HttpRequestMessage request)
        {
            ReasonPhrase = reasonPhrase;
            Request = request;
        }

        public string ReasonPhrase { get; private set; }

        public HttpRequestMessage Request { get; private set; }

        public Task<HttpResponseMessage> ExecuteAsync(CancellationToken cancellationToken)
        {
            return Task.FromResult(GetResult());
        }

        private HttpResponseMessage GetResult()
        {
            // No WWW-Authenticate header is set here; one appears only if a wrapper such as
            // ResultWithChallenge adds it.
            return new HttpResponseMessage(HttpStatusCode.Unauthorized)
            {
                RequestMessage = Request,
                ReasonPhrase = ReasonPhrase
            };
        }
    }
}
