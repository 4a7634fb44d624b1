/*
 * Rejects any request that arrives without a named principal by setting a 401 error result with no
 * challenges of its own. ChallengeAsync then adds a Bearer challenge to that response or to any
 * other 401. The filter has to run after the filters that set the principal, or it cannot see
 * their result.
 */
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http.Filters;
using System.Web.Http.Results;

namespace RnD.Security.Filters
{
    public class FailIfNotAuthenticatedFilter : IAuthenticationFilter
    {
        public bool AllowMultiple
        {  
            get { return false; }
        }

        public Task AuthenticateAsync(HttpAuthenticationContext context, CancellationToken cancellationToken)
        {
            if(context.Principal.Identity.Name!= null && context.Principal.Identity.Name!="")
            {
                return Task.FromResult(0);
            }
            context.ErrorResult = new UnauthorizedResult(new AuthenticationHeaderValue[0], context.Request);
            return Task.FromResult(0);
        }

        public Task ChallengeAsync(HttpAuthenticationChallengeContext context, CancellationToken cancellationToken)
        {
            context.Result = new ResultWithChallenge(context.Result);
            return Task.FromResult(0);
        }
    }
}
