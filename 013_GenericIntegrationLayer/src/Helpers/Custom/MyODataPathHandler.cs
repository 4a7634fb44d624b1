/*
 * Subclasses DefaultODataPathHandler and overrides Link, Parse and ParseTemplate, each only
 * passing its arguments to the base implementation, so paths are parsed, templated and linked
 * exactly as by the default handler.
 */
using System;
using Microsoft.AspNet.OData.Routing;
using Microsoft.AspNet.OData.Routing.Template;

namespace GenericIntegrationLayer.Helpers.Custom
{
    public class MyODataPathHandler : DefaultODataPathHandler
    {
        public override string Link(ODataPath path)
        {
            return base.Link(path);
        }

        public override ODataPath Parse(string serviceRoot, string odataPath, IServiceProvider requestContainer)
        {
            return base.Parse(serviceRoot, odataPath, requestContainer);
        }

        public override ODataPathTemplate ParseTemplate(string odataPathTemplate, IServiceProvider requestContainer)
        {
            return base.ParseTemplate(odataPathTemplate, requestContainer);
        }
    }
}
