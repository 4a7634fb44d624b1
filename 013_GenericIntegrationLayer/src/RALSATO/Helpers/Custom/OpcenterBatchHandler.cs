/*
 * Handles OData batch requests with its own authentication, shared settings and per-change-set
 * transactions. ProcessBatchAsync authenticates the batch's Basic credentials, puts the principal
 * on the context and thread, and saves HttpContext for later steps. The base handler then calls
 * ValidateRequest, which caches the connection, language and event manager settings in
 * HttpContextCache so that every inner request resolves the same values.
 * ExecuteRequestMessagesAsync runs each part in order: single operations are sent with the batch's
 * Authorization header, and each change set runs in its own transaction on a shared transactional
 * factory.
 */
namespace RALSATO.Helpers.Custom
{
    using GenericIntegrationLayer.Helpers;
    using GenericIntegrationLayer.Helpers.Cache;
    using Microsoft.AspNet.OData.Batch;
    using RnD.BusinessLayer.Interfaces.Factory;
    using RnD.Common.Enums;
    using RnD.Security.Helpers;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net;
    using System.Net.Http;
    using System.Security.Claims;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Web;
    using System.Web.Http;

    public class OpcenterBatchHandler : DefaultODataBatchHandler
    {
        // Mono loses HttpContext.Current after an await and no setting brings it back: the batch's
        // context flows with its calls and is put back where the batch and its requests read it.
        private static readonly AsyncLocal<HttpContext> sBatchContext = new AsyncLocal<HttpContext>();

        public OpcenterBatchHandler(HttpServer httpServer) : base(httpServer)
        {
        }

        public override Task<HttpResponseMessage> ProcessBatchAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            // If authentication fails, the batch is answered with 401 before any part is parsed or
            // run.
            ClaimsPrincipal principal = AuthenticateBatchRequest(request);

            if (principal == null)
            {
                return Task.FromResult<HttpResponseMessage>(new HttpResponseMessage(HttpStatusCode.Unauthorized));
            }

            HttpContext.Current.User = principal;
            Thread.CurrentPrincipal = principal;
            // This must be set after the principal is assigned, so the saved context carries the
            // authenticated user.
            sBatchContext.Value = HttpContext.Current;

            return base.ProcessBatchAsync(request, cancellationToken);
        }

        public override void ValidateRequest(HttpRequestMessage request)
        {
            string connectionStringName = BusinessObjectFactoryConfigurationProvider.GetConnectionStringName(request);
            string dataLanguageName = BusinessObjectFactoryConfigurationProvider.GetDataLanguage(request);
            EventManagerType eventManagerType = BusinessObjectFactoryConfigurationProvider.GetEventManagerType(request);

            // The provider methods check these cache keys first, so an inner request cannot switch
            // database, language or event mode within the batch.
            HttpContextCache.Add(HttpContextCache.CONN_STRING_KEY, connectionStringName);
            HttpContextCache.Add(HttpContextCache.DATA_LANG_KEY, dataLanguageName);
            HttpContextCache.Add(HttpContextCache.EV_MGR_KEY, eventManagerType);

            base.ValidateRequest(request);
        }

        private ClaimsPrincipal AuthenticateBatchRequest(HttpRequestMessage request)
        {
            ClaimsPrincipal principal = null;
            var credentials = AuthUtils.GetBasicAuthParameter(request);

            if (credentials == null)
            {
                return null;
            }

            var userNameAndPassword = AuthUtils.ExtractUserNameAndPassword(credentials);

            if (userNameAndPassword == null)
            {
                return null;
            }

            var userName = userNameAndPassword.Item1;
            var userPassword = userNameAndPassword.Item2;

            // The web.config check runs first, and AD is tried only if it fails. AD receives the
            // user name by ref, so the claim below carries whatever name it leaves there.
            if (IsAuthenticated(AuthUtils.AuthenticateAgainstWebConfig(userName, userPassword)) ||
                IsAuthenticated(AuthUtils.AuthenticateAgainstAD(ref userName, userPassword)))
            {
                var claims = new List<Claim>() {
                new Claim(ClaimTypes.Name, userName)
            };

                var identity = new ClaimsIdentity(claims);
                principal = new ClaimsPrincipal(identity);
            }

            return principal;
        }

        private static bool IsAuthenticated(Task<bool> authResult)
        {
            // This blocks on the authentication task; a null task counts as failure.
            return authResult != null && authResult.Result;
        }

        public override async Task<IList<ODataBatchResponseItem>> ExecuteRequestMessagesAsync(IEnumerable<ODataBatchRequestItem> requests, CancellationToken cancellationToken)
        {
            // Both the context and the principal are restored before any part runs, because inner
            // requests read the user from them.
            HttpContext.Current = sBatchContext.Value;
            Thread.CurrentPrincipal = HttpContext.Current.User;
            if (requests == null)
            {
                throw new ArgumentNullException("requests");
            }

            IList<ODataBatchResponseItem> responses = new List<ODataBatchResponseItem>();
            try
            {
                foreach (var request in requests)
                {
                    // This is reset on every iteration, because each await in the loop body may
                    // leave the context unset again.
                    HttpContext.Current = sBatchContext.Value;
                    if (request is OperationRequestItem)
                    {
                        var operationRequest = ((OperationRequestItem)request);
                        // Copying the outer Authorization header lets each inner operation pass
                        // the authentication filters with the batch's credentials.
                        operationRequest.Request.Headers.Add("Authorization", HttpContext.Current.Request.Headers["Authorization"]);
                        responses.Add(await operationRequest.SendRequestAsync(Invoker, cancellationToken));
                    }
                    else
                    {
                        await ExecuteChangeSet((ChangeSetRequestItem)request, responses, cancellationToken);
                    }
                }
            }
            catch
            {
                // If any part throws, the responses collected so far are disposed before the
                // exception is rethrown, so none of them leak.
                foreach (var response in responses)
                {
                    if (response != null)
                    {
                        response.Dispose();
                    }
                }

                throw;
            }

            return responses;
        }

        private async Task ExecuteChangeSet(ChangeSetRequestItem changeSet, IList<ODataBatchResponseItem> responses, CancellationToken cancellation)
        {
            // These values were stored by ValidateRequest, so every change set uses the
            // batch-level settings.
            string connectionStringName = (string)HttpContextCache.GetOrDefault(HttpContextCache.CONN_STRING_KEY);
            string dataLanguageName = (string)HttpContextCache.GetOrDefault(HttpContextCache.DATA_LANG_KEY);
            EventManagerType eventManagerType = (EventManagerType)HttpContextCache.GetOrDefault(HttpContextCache.EV_MGR_KEY);

            using (ITransactionalObjectFactory bof = BusinessObjectFactoryCreator.CreateTransactional(connectionStringName, eventManagerType, dataLanguageName))
            {
                // The factory stays alive while inner requests use it, and saving stays blocked
                // until the whole set has been judged.
                bof.PreventDispose = true;
                bof.PreventSaveChanges = true;

                // Registering the factory in FactoryCache, the same cache Create reads through,
                // lets the set's inner requests work on this one factory and transaction.
                FactoryCache.ForceAddToCache(bof);

                try
                {
                    using (IRDNLTransaction transaction = bof.BeginTransaction())
                    {
                        ODataBatchResponseItem response = await changeSet.SendRequestAsync(Invoker, cancellation);
                        ChangeSetResponseItem responseSet = (ChangeSetResponseItem)response;
                        responses.Add(responseSet);
                        // A set is all or nothing: a single failed status rolls back every change
                        // in it. Only when every response succeeds is saving unblocked for one
                        // SaveChanges call before commit.
                        if (responseSet.Responses.All(r => r.IsSuccessStatusCode))
                        {
                            bof.PreventSaveChanges = false;

                            bof.SaveChanges();
                            transaction.Commit();
                        }
                        else
                        {
                            transaction.Rollback();
                        }
                    }
                }
                finally
                {
                    // Clearing PreventDispose in finally lets the enclosing using dispose the
                    // factory, even when sending or committing throws.
                    bof.PreventDispose = false;
                }
            }
        }
    }
}
