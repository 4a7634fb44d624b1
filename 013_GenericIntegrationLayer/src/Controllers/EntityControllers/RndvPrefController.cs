/*
 * Exposes RndvPref over OData and adds an unbound GET function, routed as GetDefaultSystemFormat,
 * that looks up the DEFAULT_FORMAT row among the RndvSystem entities and returns its setting
 * value.
 */
using System;
using System.Linq;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using System.Web.Http.ModelBinding;
using RnD.Model.EF;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// This class represents the OData endpoint for the RndvPref.
    /// </summary>
    public class RndvPrefController : EntityODataController<RndvPref>
    {

        [HttpGet]
        [ODataRoute("GetDefaultSystemFormat")]
        public IHttpActionResult UnboundFunctionTest()
        {
            string value = "";
            // The query must run inside this block, before the factory is disposed.
            using (var boFactory = this.CreateBusinessObjectFactory())
            {
                // The cast lets the filter below compose onto the loaded RndvSystem query.
                IQueryable<RndvSystem> query = (IQueryable<RndvSystem>)boFactory.GenericEntityLoader.GetEntities("RndvSystem", true);

                value = query.FirstOrDefault(x => x.SETTING_NAME.Equals("DEFAULT_FORMAT"))
                    .SETTING_VALUE;
            }



            return this.Ok(value);
        }
    }
}
