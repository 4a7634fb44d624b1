// Stand-in for the Ninject.Extensions.Xml package (not served): loads modules written in XML,
//   <module name="...">
//     <bind service="Namespace.IService, Assembly" to="Namespace.Service, Assembly" [name="..."] [scope="singleton|transient"] />
//   </module>
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using Ninject.Modules;

namespace Ninject.Extensions.Xml
{
    /// <summary>Gives the kernel the loader of .xml module files.</summary>
    public class XmlExtensionModule : NinjectModule
    {
        public override void Load()
        {
            // Here the plug-in is built with the kernel and handed over as a ready instance,
            // whereas Ninject's component container is given a component type and an
            // implementation type and creates the implementation itself.
            Kernel.Components.Add<IModuleLoaderPlugin>(new XmlModuleLoaderPlugin(Kernel));
        }
    }

    public class XmlModuleLoaderPlugin : IModuleLoaderPlugin
    {
        private readonly IKernel mKernel;

        public XmlModuleLoaderPlugin(IKernel kernel)
        {
            mKernel = kernel;
        }

        public IEnumerable<string> SupportedExtensions => new[] { ".xml" };

        public void LoadModules(IEnumerable<string> filenames)
        {
            foreach (var lFile in filenames)
            {
                var lRoot = XDocument.Load(lFile).Root;
                if (lRoot == null || lRoot.Name.LocalName != "module")
                {
                    throw new XmlException("The root element of " + lFile + " must be <module>.");
                }
                mKernel.Load(new XmlModule(lRoot));
            }
        }
    }

    /// <summary>The bindings of one &lt;module&gt; element.</summary>
    public class XmlModule : NinjectModule
    {
        private readonly XElement mElement;

        public XmlModule(XElement element)
        {
            mElement = element;
        }

        public override string Name => (string)mElement.Attribute("name");

        public override void Load()
        {
            foreach (var lBind in mElement.Elements().Where(e => e.Name.LocalName == "bind"))
            {
                var lService = TypeOf(lBind, "service");
                var lTo = lBind.Attribute("to") == null ? lService : TypeOf(lBind, "to");
                var lSyntax = Kernel.Bind(lService).To(lTo);
                var lName = (string)lBind.Attribute("name");
                if (lName != null)
                {
                    lSyntax.Named(lName);
                }
                switch (((string)lBind.Attribute("scope") ?? "transient").ToLowerInvariant())
                {
                    case "singleton":
                        lSyntax.InSingletonScope();
                        break;
                    case "transient":
                        lSyntax.InTransientScope();
                        break;
                    default:
                        throw new XmlException("Unknown scope '" + (string)lBind.Attribute("scope") + "' in module " + Name + ".");
                }
            }
        }

        private Type TypeOf(XElement bind, string attribute)
        {
            var lName = (string)bind.Attribute(attribute);
            if (string.IsNullOrEmpty(lName))
            {
                throw new XmlException("The <bind> element of module " + Name + " lacks the attribute '" + attribute + "'.");
            }
            return Type.GetType(lName, true);
        }
    }
}
