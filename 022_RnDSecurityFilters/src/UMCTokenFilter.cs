/*
 * An obsolete filter that authenticates from a form-encoded request body instead of the
 * Authorization header. Authenticate requires all five fields: user, password, claim, signature
 * and keyid. If any of them is absent, the principal is left as it was. Otherwise the fields go to
 * AuthUtils.AuthenticateAgainstUMC, and, unlike the base class, a rejection sets a 401
 * AuthenticationFailureResult with an explanatory reason phrase.
 */
using RnD.Security.Helpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Security.Claims;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http.Filters;

namespace RnD.Security.Filters
{
    [Obsolete("Not used")]
    public class UMCTokenFilter : AuthenticationFilterBase
    {
        public UMCTokenFilter()
        {
            AuthorizationScheme = null;
        }

        public override async Task<IPrincipal> Authenticate(
            HttpAuthenticationContext context, CancellationToken cancellationToken)
        {
            HttpRequestMessage request = context.Request;

            // The body is parsed as a query string, so values are URL-decoded, and a field
            // repeated in the body comes back as one comma-joined value.
            var content = await request.Content.ReadAsStringAsync();
            var userName = HttpUtility.ParseQueryString(content).Get("user");
            var password = HttpUtility.ParseQueryString(content).Get("password");
            var claim = HttpUtility.ParseQueryString(content).Get("claim");
            var signature = HttpUtility.ParseQueryString(content).Get("signature");
            var keyid = HttpUtility.ParseQueryString(content).Get("keyid");
            if (new List<string> { userName, password, claim,signature,keyid }.Contains(null))
            {
                return context.Principal;
            }

            IPrincipal principal = await AuthenticateAsync(userName, password,claim,signature,keyid,
                    cancellationToken);
            if (principal == null)
            {
                context.ErrorResult = new AuthenticationFailureResult("Invalid username or password",
                    request);
                return context.Principal;
            }

            context.Principal = principal;
            return context.Principal;
        }

        /// <summary>
        /// A new overload, not an override: the inherited two-string hook is unchanged and still
        /// returns null.
        /// </summary>
        protected async Task<IPrincipal> AuthenticateAsync(string userName,
            string password, string claim, string signature, string keyid, CancellationToken cancellationToken)
        {
            var userAuthenticated = await AuthUtils.AuthenticateAgainstUMC(userName, password,claim,signature,keyid);
            if (!userAuthenticated)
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
