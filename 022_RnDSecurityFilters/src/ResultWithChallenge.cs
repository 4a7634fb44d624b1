/*
 * A decorator that runs the wrapped result and adds a Bearer WWW-Authenticate challenge with an
 * empty parameter, only when the response is 401 Unauthorized. All other responses pass through
 * unchanged.
 */
using System.Net;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http;

namespace RnD.Security.Filters
{
    public class ResultWithChallenge : IHttpActionResult
    {
        /// <summary>
        /// The inner result is executed exactly once per ExecuteAsync call.
        /// </summary>
        private IHttpActionResult mAction;

        public ResultWithChallenge(IHttpActionResult aAction)
        {
            mAction = aAction;
        }

        public async Task<System.Net.Http.HttpResponseMessage> ExecuteAsync(CancellationToken cancellationToken)
        {
            var response = await mAction.ExecuteAsync(cancellationToken);

            if (response.StatusCode == HttpStatusCode.Unauthorized)
            {
                response.Headers.WwwAuthenticate.Add(new AuthenticationHeaderValue("Bearer", ""));
            }

            return response;
        }
    }
}
