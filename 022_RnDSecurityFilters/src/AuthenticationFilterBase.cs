/*
 * Provides the shared skeleton for Web API authentication filters that read credentials from the
 * Authorization header. AuthenticateAsync screens the request and passes matching requests to
 * Authenticate. Authenticate decodes the user:password pair and calls the protected
 * AuthenticateAsync hook, which subclasses override to check the credentials. A successful check
 * replaces the context principal. A failed one leaves the principal unchanged and sets no error,
 * so a later filter such as FailIfNotAuthenticatedFilter has to reject the request. Position feeds
 * the ordering done by CustomFilterInfo.
 */
using RnD.Common.Configuration.Sections;
using RnD.Security.Helpers;
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Claims;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http.Filters;
using System.Web.Http.Results;

namespace RnD.Security.Filters
{
    public abstract class AuthenticationFilterBase : IAuthenticationFilter, IBaseAttribute
    {
        /// <summary>
        /// Set by subclass constructors and compared case-sensitively with the header scheme, so
        /// "basic" does not match "Basic".
        /// </summary>
        protected string AuthorizationScheme;

        #region IAuthenticationFilter Members

        public bool AllowMultiple
        {
            get { return false; }
        }

        /// <summary>
        /// When CustomFilterProvider sorts filters, lower values come earlier; the default is 0.
        /// </summary>
        public int Position { get; set; }

        public AuthenticationFilterBase()
        {
            Position = 0;
        }
        public AuthenticationFilterBase(int position)
        {
            Position = position;
        }

        public async Task AuthenticateAsync(HttpAuthenticationContext context,
            CancellationToken cancellationToken)
        {
            // A principal that an earlier filter has already named is kept, so the first filter to
            // authenticate wins.
            if (isAuthenticated(context))
            {
                return;
            }

            var request = context.Request;
            var authorization = request.Headers.Authorization;

            if (authorization == null)
            {
                return;
            }

            if (authorization.Scheme != AuthorizationScheme)
            {
                return;
            }

            if (String.IsNullOrEmpty(authorization.Parameter))
            {
                return;
            }

            // The returned principal is not used here, because Authenticate updates
            // context.Principal itself.
            await Authenticate(context, cancellationToken);
        }

        public virtual async Task<IPrincipal> Authenticate(
            HttpAuthenticationContext context, CancellationToken cancellationToken)
        {
            Tuple<string, string> userNameAndPassword =
                AuthUtils.ExtractUserNameAndPassword(context.Request.Headers.Authorization
                    .Parameter);
            if (userNameAndPassword == null)
            {
                return context.Principal;
            }

            string userName = userNameAndPassword.Item1;
            string password = userNameAndPassword.Item2;

            IPrincipal principal = await AuthenticateAsync(userName, password,
                    cancellationToken);
            if (principal == null)
            {
                return context.Principal;
            }

            context.Principal = principal;
            return context.Principal;
        }

        /// <summary>
        /// The default hook rejects everything; subclasses return a principal on success or null on
        /// failure.
        /// </summary>
        protected virtual async Task<IPrincipal> AuthenticateAsync(string userName,
            string password, CancellationToken cancellationToken)
        {
            return null;
        }

        public Task ChallengeAsync(HttpAuthenticationChallengeContext context, CancellationToken cancellationToken)
        {
            context.Result = new ResultWithChallenge(context.Result);
            return Task.FromResult(0);
        }

        public bool isAuthenticated(HttpAuthenticationContext aContext)
        {
            return aContext.Principal.Identity.Name != null && aContext.Principal.Identity.Name != "";
        }

        #endregion
    }
}
