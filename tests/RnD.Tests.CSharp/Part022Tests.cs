/*
 * Checks the authentication filter chain that RALSATOAuthenticationHelper builds, run by hand
 * against requests with or without a Basic header. Each context starts with a principal whose name
 * is empty, so a name left empty after the chain means no filter accepted the caller. A success
 * sets the integration user's principal and no ErrorResult, while any refusal leaves the principal
 * alone and sets UnauthorizedResult, which comes from the last, refusing filter.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using System.Web.Http.Results;
using RALSATO.Helpers;
using RnD.Security.Filters;
using Xunit;

namespace RnD.Tests.CSharp
{
    public class Part022Tests
    {
        private static HttpAuthenticationContext Context(string aUser, string aPassword)
        {
            var lRequest = new HttpRequestMessage(HttpMethod.Get, "http://localhost/odata/RndvAl");
            // A null user sends no Authorization header at all, which is the missing-header case.
            if (aUser != null)
                lRequest.Headers.Authorization = new AuthenticationHeaderValue("Basic",
                    Convert.ToBase64String(Encoding.ASCII.GetBytes(aUser + ":" + aPassword)));
            var lActionContext = new HttpActionContext { ControllerContext = new HttpControllerContext { Request = lRequest } };
            // The starting principal has an empty name so the assertions can tell whether a filter
            // replaced it.
            return new HttpAuthenticationContext(lActionContext, new GenericPrincipal(new GenericIdentity(""), new string[0]));
        }

        /// <summary>Runs the configured filters in order, as Web API does.</summary>
        private static HttpAuthenticationContext Authenticate(string aUser, string aPassword)
        {
            var lContext = Context(aUser, aPassword);
            foreach (var lFilter in RALSATOAuthenticationHelper.GetFilters())
                lFilter.AuthenticateAsync(lContext, CancellationToken.None).Wait();
            return lContext;
        }

        [Fact]
        public void IntegrationUser_IsAuthenticated()
        {
            var lContext = Authenticate("ralsato", "secret");

            Assert.Equal("ralsato", lContext.Principal.Identity.Name);
            Assert.Null(lContext.ErrorResult);
        }

        [Theory]
        [InlineData("someone", "secret")]
        [InlineData("ralsato", "wrong")]
        public void WrongUserOrPassword_IsRefused(string aUser, string aPassword)
        {
            var lContext = Authenticate(aUser, aPassword);

            Assert.Equal("", lContext.Principal.Identity.Name);
            // The refusing filter sets UnauthorizedResult because no earlier filter authenticated
            // the caller.
            Assert.IsType<UnauthorizedResult>(lContext.ErrorResult);
        }

        [Fact]
        public void MissingAuthorizationHeader_IsRefused()
        {
            var lContext = Authenticate(null, null);

            Assert.Equal("", lContext.Principal.Identity.Name);
            Assert.IsType<UnauthorizedResult>(lContext.ErrorResult);
        }

        [Fact]
        public void GetFilters_SkipsUnknownNames_NumbersTheOthers_AndEndsWithTheRefusingFilter()
        {
            var lFilters = RALSATOAuthenticationHelper.GetFilters();

            Assert.Equal(2, lFilters.Count);
            // Position 1 is the number the helper gives the one accepted name; the refusing filter
            // comes last so it sees the outcome of all the others.
            Assert.Equal(1, Assert.IsType<BasicAutenticationIntegrationUserFilter>(lFilters[0]).Position);
            Assert.IsType<FailIfNotAuthenticatedFilter>(lFilters[1]);
        }
    }
}
