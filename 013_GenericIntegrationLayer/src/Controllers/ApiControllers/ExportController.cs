/*
 * Serves HTTP GET endpoints that export a specification, a sample or a request as XML text. Each
 * action gets the customization object factory from a business object factory. That factory is
 * created lazily from the current request and shared by all actions of the controller instance.
 * The action then fetches the object, touches its child collections so they are populated, and
 * passes it to ExportToXml. The XML string goes back as application/xml: UTF-8 for specification
 * and sample, big-endian UTF-16 through XmlResult for request.
 */
using RnD;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Model;
using RnD.Model.BaseTypes;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Web.Http;

namespace GenericIntegrationLayer.Controllers.ApiControllers
{
    public class ExportController : ApiController
    {
        /// <summary>
        /// Cached factory; null until BusinessObjectFactory is first read, and set back to null by
        /// Dispose so a later read would create a new one.
        /// </summary>
        private IEventAwareObjectFactory bof;
        private IEventAwareObjectFactory BusinessObjectFactory
        {
            get
            {
                if (bof == null)
                    bof = Helpers.BusinessObjectFactoryCreator.Create(this.Request);
                return bof;
            }
        }

        /// <summary>
        /// The cached factory is released and cleared only on managed disposal, that is when
        /// disposing is true.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (bof != null)
                    bof.Dispose();
                bof = null;
            }
            base.Dispose(disposing);
        }

        [HttpGet]
        public HttpResponseMessage SpecificationToXml(int spid, int spversion)
        {

            // The cast throws InvalidCastException if the returned object is not an
            // ICustomizationObjectFactory.
            var cof = (ICustomizationObjectFactory)BusinessObjectFactory.GetCustomizationObjectFactory;
            
            ISpecification specification = cof.AdvancedAPI.Specification.GetSpecification(spid, spversion);

            // Info cards and their fields are touched before ExportToXml so they are loaded when
            // the export reads them.
            LoadInfoCardsAndInfoFields(specification);

            string result = cof.AdvancedAPI.Utilities.ExportToXml(specification);

            return new HttpResponseMessage() { Content = new StringContent(result, Encoding.UTF8, "application/xml") };
        }

        [HttpGet]
        public HttpResponseMessage SampleToXml(int scid)
        {

            var cof = (ICustomizationObjectFactory)BusinessObjectFactory.GetCustomizationObjectFactory;

            var sample = cof.AdvancedAPI.Sample.GetSample(scid);

            LoadInfoCardsAndInfoFields(sample);
            // Samples also get their parameter groups, parameters, methods and method cells loaded
            // before export.
            LoadParameterGroupsAndTheirChildren(sample);

            string result = cof.AdvancedAPI.Utilities.ExportToXml(sample);

            return new HttpResponseMessage() { Content = new StringContent(result, Encoding.UTF8, "application/xml") };
        }

        [HttpGet]
        public HttpResponseMessage RequestToXml(int rqid)
        {

            var cof = (ICustomizationObjectFactory)BusinessObjectFactory.GetCustomizationObjectFactory;
            var request = cof.AdvancedAPI.Request.GetRequest(rqid);
            LoadInfoCardsAndInfoFields(request);

            string result = cof.AdvancedAPI.Utilities.ExportToXml(request);

            return XmlResult(result);
        }

        /// <summary>
        /// Encodes the text as big-endian UTF-16 (Encoding.BigEndianUnicode), unlike the UTF-8
        /// responses built inline above.
        /// </summary>
        private static HttpResponseMessage XmlResult(string xmlContent)
        {
            return new HttpResponseMessage()
            {
                Content = new StringContent(xmlContent, Encoding.BigEndianUnicode, "application/xml")
            };
        }

        private static void LoadInfoCardsAndInfoFields(IHasInfoCards parentObject)
        {
            foreach (var infoCard in parentObject.InfoCards)
            {
                //just accessing all info fields so that those will be loaded.
                var fields = infoCard.InfoFields;
            }
        }

        private static void LoadParameterGroupsAndTheirChildren(ISample parentObject)
        {
            // ToList at each level forces a full enumeration of that collection; the lists
            // themselves are never used afterwards.
            foreach (var group in parentObject.ParameterGroups)
            {
                List<IParameter> parameters = group.Parameters.ToList();
                foreach (var parameter in parameters)
                {
                    List<IMethod> methods = parameter.Methods.ToList();
                    foreach (var method in methods)
                    {
                        List<IMethodCell> methodCells = method.MethodCells.ToList();
                    }
                }
            }
        }
    }
}
