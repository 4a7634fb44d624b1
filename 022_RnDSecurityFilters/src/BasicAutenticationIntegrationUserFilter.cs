/*
 * A Basic-scheme filter that accepts only the one integration account held in the suite
 * configuration. On a match it builds a claims principal whose name claim is the supplied user
 * name. The identity is built without an authentication type, so IsAuthenticated reports false
 * while Name is set; the filters here test Name.
 */
using RnD.Security.Helpers;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Security.Claims;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;

namespace RnD.Security.Filters
{
    public class BasicAutenticationIntegrationUserFilter : AuthenticationFilterBase
    {
        public BasicAutenticationIntegrationUserFilter()
        {
            Position = 0;
            AuthorizationScheme = "Basic";
        }
        public BasicAutenticationIntegrationUserFilter(int position)
        {
            Position = position;
            AuthorizationScheme = "Basic";
        }

        protected override async Task<IPrincipal> AuthenticateAsync(string userName,
            string password, CancellationToken cancellationToken)
        {
            // AuthUtils checks the credentials by exact, case-sensitive comparison against a
            // single configured entry.
            var authResult = await AuthUtils.AuthenticateAgainstWebConfig(userName, password);
            if (!authResult)
            {
                return null;
            }
            return new ClaimsPrincipal(
                new ClaimsIdentity(new List<Claim>
                {
                            new Claim("http://schemas.xmlsoap.org/ws/2005/05/identity/claims/name", userName)
                        }
                        ));
        }
    }
}
