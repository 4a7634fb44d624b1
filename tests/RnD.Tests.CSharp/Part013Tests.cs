using System;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Reflection;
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
    public class Part013Tests
    {
        /// <summary>Runs the exception filter and returns the status and the OData error it answers with.</summary>
        private static Tuple<HttpStatusCode, ODataError> Filter(Exception aException)
        {
            var lRequest = new HttpRequestMessage(HttpMethod.Get, "http://localhost/odata/RndvAl");
            lRequest.SetConfiguration(new HttpConfiguration());
            var lActionContext = new HttpActionContext { ControllerContext = new HttpControllerContext { Request = lRequest } };
            var lContext = new HttpActionExecutedContext(lActionContext, aException);

            new OpcenterExceptionFilterAttribute().OnException(lContext);

            return Tuple.Create(lContext.Response.StatusCode, (ODataError)((ObjectContent)lContext.Response.Content).Value);
        }

        [Fact]
        public void ExceptionFilter_BusinessException_IsAHandledError()
        {
            var lResult = Filter(new BusinessException("No server license is available!"));

            Assert.Equal(HttpStatusCode.InternalServerError, lResult.Item1);
            Assert.Equal("200", lResult.Item2.ErrorCode);
            Assert.Equal("No server license is available!", lResult.Item2.Message);
        }

        [Fact]
        public void ExceptionFilter_UnwrapsTargetInvocationException()
        {
            var lResult = Filter(new TargetInvocationException(new InvalidOperationException("inner")));

            Assert.Equal("100", lResult.Item2.ErrorCode);
            Assert.Equal("inner", lResult.Item2.Message);
        }

        [Fact]
        public void ExceptionFilter_AggregateException_JoinsEveryMessage()
        {
            var lResult = Filter(new AggregateException(new Exception("A"), new Exception("B")));

            Assert.Equal("200", lResult.Item2.ErrorCode);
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
            var lBuilder = new ODataConventionModelBuilder();
            new RndvAl_ModelBuilder().BuildModel(lBuilder);

            var lSet = lBuilder.EntitySets.Single(s => s.Name == "RndvAl");
            Assert.Equal(new[] { "AL" }, lSet.EntityType.Keys.Select(k => k.Name));
            var lNames = lSet.EntityType.Properties.Select(p => p.Name).ToList();
            Assert.Contains("ACTIVE", lNames);
            Assert.Contains("SHORT_DESC_TRANSLATED", lNames);
            Assert.DoesNotContain("ACTIVE_STR", lNames);
            Assert.DoesNotContain("EV_SEQ", lNames);
        }

        [Fact]
        public void Service_AnswersMetadataAndServiceDocumentToTheIntegrationUserOnly()
        {
            var lConfig = new HttpConfiguration();
            GenericIntegrationLayer.WebApiConfig.Register(lConfig);
            using (var lClient = new HttpClient(new HttpServer(lConfig)))
            {
                Assert.Equal(HttpStatusCode.Unauthorized, lClient.GetAsync("http://localhost/odata/").Result.StatusCode);

                lClient.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.ASCII.GetBytes("ralsato:wrong")));
                Assert.Equal(HttpStatusCode.Unauthorized, lClient.GetAsync("http://localhost/odata/").Result.StatusCode);

                lClient.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.ASCII.GetBytes("ralsato:secret")));
                var lMetadata = lClient.GetAsync("http://localhost/odata/$metadata").Result;
                Assert.Equal(HttpStatusCode.OK, lMetadata.StatusCode);
                var lXml = lMetadata.Content.ReadAsStringAsync().Result;
                Assert.Contains("<EntitySet Name=\"RndvSc\"", lXml);
                Assert.Contains("<Function Name=\"GetDefaultSystemFormat\"", lXml);
                Assert.Contains("\"url\":\"RndvSc\"", lClient.GetAsync("http://localhost/odata/").Result.Content.ReadAsStringAsync().Result);
            }
        }
    }
}
