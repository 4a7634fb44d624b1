using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Reflection;
using System.ServiceModel;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using GenericIntegrationLayer.Helpers.Custom;
using GenericIntegrationLayer.Helpers.ModelBuilders;
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData;
using RnD.Common.Exceptions;
using Xunit;

namespace RnD.Tests.CSharp
{
    /// <summary>
    /// Sharing this collection name with the console test makes xUnit run them one after another,
    /// since both open a host on port 18734.
    /// </summary>
    [Collection("licence stand-in")]
    public class Part013Tests
    {
        /// <summary>Runs the exception filter and returns the status and the OData error it answers with.</summary>
        private static Tuple<HttpStatusCode, ODataError> Filter(Exception aException)
        {
            var lRequest = new HttpRequestMessage(HttpMethod.Get, "http://localhost/odata/RndvAl");
            // Responses built from a request need its HttpConfiguration for content negotiation,
            // so the filter could not answer without it.
            lRequest.SetConfiguration(new HttpConfiguration());
            var lActionContext = new HttpActionContext { ControllerContext = new HttpControllerContext { Request = lRequest } };
            // The context carries the exception and no response; the filter is expected to set
            // Response.
            var lContext = new HttpActionExecutedContext(lActionContext, aException);

            new OpcenterExceptionFilterAttribute().OnException(lContext);

            // The casts fail the test if the filter answers with anything other than object
            // content holding an ODataError.
            return Tuple.Create(lContext.Response.StatusCode, (ODataError)((ObjectContent)lContext.Response.Content).Value);
        }

        [Fact]
        public void ExceptionFilter_BusinessException_IsAHandledError()
        {
            var lResult = Filter(new BusinessException("No server license is available!"));

            // A business error still answers 500; only the error code, "200", marks it as handled.
            Assert.Equal(HttpStatusCode.InternalServerError, lResult.Item1);
            Assert.Equal("200", lResult.Item2.ErrorCode);
            Assert.Equal("No server license is available!", lResult.Item2.Message);
        }

        [Fact]
        public void ExceptionFilter_UnwrapsTargetInvocationException()
        {
            // The outer wrapper is dropped, so both code and message come from the
            // InvalidOperationException: "100" and "inner".
            var lResult = Filter(new TargetInvocationException(new InvalidOperationException("inner")));

            Assert.Equal("100", lResult.Item2.ErrorCode);
            Assert.Equal("inner", lResult.Item2.Message);
        }

        [Fact]
        public void ExceptionFilter_AggregateException_JoinsEveryMessage()
        {
            var lResult = Filter(new AggregateException(new Exception("A"), new Exception("B")));

            Assert.Equal("200", lResult.Item2.ErrorCode);
            // The inner messages "A" and "B" are joined with a newline, and the aggregate counts
            // as handled, code "200".
            Assert.Equal("A\nB", lResult.Item2.Message);
        }

        [Fact]
        public void ExceptionFilter_OtherException_IsAnUnhandledError()
        {
            var lResult = Filter(new InvalidOperationException("boom"));

            Assert.Equal("100", lResult.Item2.ErrorCode);
            Assert.Equal("boom", lResult.Item2.Message);
        }

        [Fact]
        public void ModelBuilder_RegistersTheEntitySetItsKeyAndPublishedNames()
        {
            // The convention builder collects the entity sets and types that the model builder
            // registers.
            var lBuilder = new ODataConventionModelBuilder();
            new RndvAl_ModelBuilder().BuildModel(lBuilder);

            var lSet = lBuilder.EntitySets.Single(s => s.Name == "RndvAl");
            // AL is the only key, and ACTIVE_STR and EV_SEQ must stay out of the published names
            // while ACTIVE and SHORT_DESC_TRANSLATED are in.
            Assert.Equal(new[] { "AL" }, lSet.EntityType.Keys.Select(k => k.Name));
            var lNames = lSet.EntityType.Properties.Select(p => p.Name).ToList();
            Assert.Contains("ACTIVE", lNames);
            Assert.Contains("SHORT_DESC_TRANSLATED", lNames);
            Assert.DoesNotContain("ACTIVE_STR", lNames);
            Assert.DoesNotContain("EV_SEQ", lNames);
        }

        /// <summary>
        /// Status, method result, event and workflow info card attribute sets are keyed by every column that tells their rows apart, and the
        /// bound CreateBom action declares its string result.
        /// </summary>
        [Fact]
        public void ModelBuilders_KeyEachRowApartAndDeclareCreateBomsResult()
        {
            // All five builders share one model builder, so their registrations must not clash;
            // lKeys fails through Single if a set is missing or registered twice.
            var lBuilder = new ODataConventionModelBuilder();
            new RndvLcSs_ModelBuilder().BuildModel(lBuilder);
            new RndvRScMe_ModelBuilder().BuildModel(lBuilder);
            new RndvSchEv_ModelBuilder().BuildModel(lBuilder);
            new RndvSpIi_ModelBuilder().BuildModel(lBuilder);
            new RndvWfIcAu_ModelBuilder().BuildModel(lBuilder);

            Func<string, string[]> lKeys = aSet => lBuilder.EntitySets.Single(s => s.Name == aSet).EntityType.Keys.Select(k => k.Name).ToArray();
            // Equal compares the key names in order, so the declared key order matters; for
            // RndvRScMe only the presence of REANALYSIS is checked.
            Assert.Equal(new[] { "LC", "VERSION", "SS" }, lKeys("RndvLcSs"));
            Assert.Contains("REANALYSIS", lKeys("RndvRScMe"));
            Assert.Equal(new[] { "SCH", "EV" }, lKeys("RndvSchEv"));
            Assert.Equal(new[] { "WF", "IC", "ICNODE", "AU", "AUSEQ" }, lKeys("RndvWfIcAu"));
            // A non-null ReturnType means the action declares a result; Single also fails if two
            // operations are named CreateBom.
            Assert.NotNull(lBuilder.Operations.Single(p => p.Name == "CreateBom").ReturnType);
        }

        /// <summary>
        /// A material update that leaves the active flag out keeps the stored state, as it does for the
        /// other fields left out.
        /// </summary>
        [Fact]
        public void UpdateMaterial_WithoutTheActiveFlag_KeepsAnInactiveMaterialInactive()
        {
            // DefaultValue.Mock makes each unset member return a mock, so the deep chains set up
            // below resolve, and calls that are not set up get mocks instead of null.
            var lBof = new Moq.Mock<RnD.BusinessLayer.Interfaces.Factory.IEventAwareObjectFactory> { DefaultValue = Moq.DefaultValue.Mock };
            // The lambda builds a new DTO on each call, so each read sees the stored state rather
            // than one instance the update may have changed.
            lBof.Setup(b => b.Belmebex.Material.GetFull(5m)).Returns(() => new RnD.BusinessLayer.Interfaces.Belmebex.Model.MaterialDTO { Description = "Resin", IsActive = RnD.Common.Enums.NullableBool.False });
            lBof.Setup(b => b.Utilities.GetUnits()).Returns(new System.Collections.Generic.List<string>());

            // Only DESCRIPTION is given; every other argument, the active flag among them, is left
            // null and so counts as left out.
            var lMaterial = new RALSATO.Common.Operations.RndvMaterialOperations().UpdateMaterial(lBof.Object, 5m, new RALSATO.Common.Models.MaterialArguments { DESCRIPTION = "Resin base" });

            Assert.Equal("Resin base", lMaterial.Description);
            Assert.Equal(RnD.Common.Enums.NullableBool.False, lMaterial.IsActive);
        }

        [Fact]
        public void Service_AnswersMetadataAndServiceDocumentToTheIntegrationUserOnly()
        {
            // The real registration brings the routes, the authentication filters and the OData
            // model; HttpServer runs the pipeline in memory, with no socket.
            var lConfig = new HttpConfiguration();
            GenericIntegrationLayer.WebApiConfig.Register(lConfig);
            using (var lClient = new HttpClient(new HttpServer(lConfig)))
            {
                // No header and a wrong password are both answered 401 before any controller runs.
                Assert.Equal(HttpStatusCode.Unauthorized, lClient.GetAsync("http://localhost/odata/").Result.StatusCode);

                lClient.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.ASCII.GetBytes("ralsato:wrong")));
                Assert.Equal(HttpStatusCode.Unauthorized, lClient.GetAsync("http://localhost/odata/").Result.StatusCode);

                lClient.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.ASCII.GetBytes("ralsato:secret")));
                var lMetadata = lClient.GetAsync("http://localhost/odata/$metadata").Result;
                Assert.Equal(HttpStatusCode.OK, lMetadata.StatusCode);
                var lXml = lMetadata.Content.ReadAsStringAsync().Result;
                Assert.Contains("<EntitySet Name=\"RndvSc\"", lXml);
                Assert.Contains("<Function Name=\"GetDefaultSystemFormat\"", lXml);
                // The service document lists each entity set by its url, so RndvSc appears there
                // as in the metadata.
                Assert.Contains("\"url\":\"RndvSc\"", lClient.GetAsync("http://localhost/odata/").Result.Content.ReadAsStringAsync().Result);
            }
        }
    
        /// <summary>
        /// Calls the service in process as the integration user, with the refusing licence stand-in at App.config's
        /// endpoint and a request's HttpContext (the controllers keep their factory in it, as under the web server).
        /// </summary>
        private static void CallAsIntegrationUser(Action<HttpClient> aCalls)
        {
            using (var lLicenseServer = new ServiceHost(typeof(LicenseServerStandIn.RefusingLicenseServer), new Uri("http://localhost:18734/LicenseServer")))
            {
                lLicenseServer.AddServiceEndpoint(typeof(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), new BasicHttpBinding(), string.Empty);
                lLicenseServer.Open();
                var lConfig = new HttpConfiguration();
                GenericIntegrationLayer.WebApiConfig.Register(lConfig);
                lConfig.IncludeErrorDetailPolicy = IncludeErrorDetailPolicy.Always; // as to a local caller of the host
                // Mono's HttpRuntime puts web.config's configuration system in place of App.config's: put it back.
                var lConfigSystem = typeof(ConfigurationManager).GetField("configSystem", BindingFlags.Static | BindingFlags.NonPublic);
                var lAppConfig = lConfigSystem.GetValue(null);
                HttpContext.Current = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(TextWriter.Null));
                lConfigSystem.SetValue(null, lAppConfig);
                using (var lClient = new HttpClient(new HttpServer(lConfig)))
                {
                    lClient.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.ASCII.GetBytes("ralsato:secret")));
                    aCalls(lClient);
                }
                HttpContext.Current = null;
            }
        }

        /// <summary>
        /// The status defaults to 500; the message is searched as plain text in the body, whatever
        /// format the error takes.
        /// </summary>
        private static void AssertRefused(HttpResponseMessage aResponse, HttpStatusCode aStatus = HttpStatusCode.InternalServerError)
        {
            Assert.Equal(aStatus, aResponse.StatusCode);
            Assert.Contains("No server license is available!", aResponse.Content.ReadAsStringAsync().Result);
        }

        private static HttpContent Json(string aJson)
        {
            return new StringContent(aJson, Encoding.UTF8, "application/json");
        }

        private static HttpContent Batch(string aBody)
        {
            var lContent = new StringContent(aBody);
            // The boundary batch_1 must match the delimiters written in the batch body.
            lContent.Headers.ContentType = MediaTypeHeaderValue.Parse("multipart/mixed; boundary=batch_1");
            return lContent;
        }

        [Fact]
        public void EntitySetQuery_ReachesTheLicenceRefusal()
        {
            // The filter, select and top options have to parse for the call to get as far as the
            // licence check.
            CallAsIntegrationUser(c => AssertRefused(c.GetAsync("http://localhost/odata/RndvSt?$filter=ST gt 1&$select=ST&$top=2").Result));
        }

        [Fact]
        public void ActionsAndFunctions_ReachTheLicenceRefusal()
        {
            CallAsIntegrationUser(c =>
            {
                AssertRefused(c.PostAsync("http://localhost/odata/CreateSampleBySampleTypeId", Json("{\"ID\":1}")).Result);
                AssertRefused(c.PostAsync("http://localhost/odata/RndvSc(1)/ChangeStatus", Json("{\"StatusTo\":2,\"Comment\":\"c\"}")).Result);
                AssertRefused(c.GetAsync("http://localhost/odata/RndvSp(1,1)/GetNextAvailableStatuses").Result);
                AssertRefused(c.GetAsync("http://localhost/odata/GetDefaultSystemFormat").Result);
                var lDocuments = new MultipartFormDataContent { { new StringContent("hello"), "file", "doc.txt" } };
                // The multipart upload answers 400 rather than 500, yet its body still carries the
                // licence refusal.
                AssertRefused(c.PostAsync("http://localhost/odata/RndvScIi(1,1,1,1,1)/UploadNewDocuments", lDocuments).Result, HttpStatusCode.BadRequest);
            });
        }

        [Fact]
        public void BatchWithAChangeSet_IsAuthenticatedOnceAndReachesTheLicenceRefusal()
        {
            // One batch holds one change set with a single POST; the empty last item ends the body
            // with a CRLF after the closing boundary.
            var lBatch = string.Join("\r\n", "--batch_1", "Content-Type: multipart/mixed; boundary=changeset_1", "",
                "--changeset_1", "Content-Type: application/http", "Content-Transfer-Encoding: binary", "Content-ID: 1", "",
                "POST http://localhost/odata/RndvScPg(1,1,1)/ChangeStatus HTTP/1.1", "Content-Type: application/json", "",
                "{\"StatusTo\":2}", "--changeset_1--", "--batch_1--", "");
            CallAsIntegrationUser(c =>
            {
                AssertRefused(c.PostAsync("http://localhost/odata/$batch", Batch(lBatch)).Result);
                // Without credentials the same batch is refused 401, so authentication is applied
                // to the outer batch request, not only to the parts inside it.
                c.DefaultRequestHeaders.Authorization = null;
                Assert.Equal(HttpStatusCode.Unauthorized, c.PostAsync("http://localhost/odata/$batch", Batch(lBatch)).Result.StatusCode);
            });
        }

        [Fact]
        public void ExportForms_ReachTheLicenceRefusal()
        {
            CallAsIntegrationUser(c =>
            {
                // The plain api routes sit behind the same authentication and reach the licence
                // check like the OData routes.
                AssertRefused(c.GetAsync("http://localhost/api/Export/SampleToXml?scid=1").Result);
                AssertRefused(c.GetAsync("http://localhost/api/Export/SpecificationToXml?spid=1&spversion=1").Result);
                AssertRefused(c.GetAsync("http://localhost/api/Export/RequestToXml?rqid=1").Result);
            });
        }
    }
}
