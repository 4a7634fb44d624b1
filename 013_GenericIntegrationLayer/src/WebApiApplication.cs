/*
 * Registers the Web API configuration once, when the application starts.
 */
using System.Web;
using System.Web.Http;

namespace GenericIntegrationLayer
{
    public class WebApiApplication : System.Web.HttpApplication
    {
        protected void Application_Start()
        {
            GlobalConfiguration.Configure(WebApiConfig.Register);
        }
    }
}
