using RnD.Security.Helpers;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Security.Claims;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;
using System.Web;

namespace RnD.Security.Filters
{
    public class BasicAuthenticationFilter : AuthenticationFilterBase
    {
        public BasicAuthenticationFilter()
        {
            Position = 0;
            this.AuthorizationScheme = "Basic";
        }
        public BasicAuthenticationFilter(int position)
        {
            Position = position;
            this.AuthorizationScheme = "Basic";
        }

        protected override async Task<IPrincipal> AuthenticateAsync(string userName,
            string password, CancellationToken cancellationToken)
        {
            // userName is passed by ref and may be rewritten: for ".\svc" the local branch returns
            // "<machine name>\svc", and that rewritten form becomes the name claim.
            var authResult = await AuthUtils.AuthenticateAgainstAD(ref userName, password);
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
