/*
 * An OData controller that exposes actions on one sample parameter row, which is addressed by the
 * five-part key SC, PG, PGNODE, PA and PANODE. Every action opens a business object factory in a
 * using block and runs FARAndLicenseCheck for the Lims application and the Sample feature. A
 * non-empty message from that check becomes a 401 response. Otherwise the action delegates to an
 * operations or status helper. Actions that change data call SaveChanges on the same factory
 * before it is disposed, so nothing is persisted unless that call is reached.
 */
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using RALSATO.Helpers.Mappers;
using RALSATO.Models;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Common.Enums;
using RnD.Model;
using RnD.Model.EF;
using System;
using System.Data.Entity;
using System.Linq;
using System.Web.Http;
using System.Web.Http.ModelBinding;
using ODataController = Microsoft.AspNet.OData.ODataController;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    /// The actions below are bound to the key route RndvScPa({sc},{pg},{pgnode},{pa},{panode}).
    /// GetInternal and FARAndLicenseCheck are called here but are not declared in this class.
    /// </summary>
    public class RndvScPaController : EntityODataController<RndvScOpenFARAuthorizer, RndvScPa>
    {
        [HttpPost]
        [ODataRoute("RndvScPa({sc},{pg},{pgnode},{pa},{panode})/Update")]
        public IHttpActionResult Update([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE
            , [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, Delta<UpdateScPaArguments> arguments)
        {
            // Validation runs before any factory is created, so an invalid body is rejected
            // without an access check or a database lookup.
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState);
            }
            using (var bolFactory = CreateBusinessObjectFactory())
            {
                // The check returns an error message; null or empty means access is granted. This
                // action checks the SampleParameter topic.
                var result = FARAndLicenseCheck(bolFactory,
                            FunctionalAccessRights.APPLIC.Lims,
                            FunctionalAccessRights.FEATURE.Sample,
                            FunctionalAccessRights.TOPIC.SampleParameter);

                if (!string.IsNullOrEmpty(result))
                {
                    return Unauthorized(result);
                }

                var rndvScPaOps = new RndvScPaOperations();
                // The row is looked up by the full five-part key, and null means no row matched.
                var parameter = rndvScPaOps.GetParameter(bolFactory, SC, PG, PGNODE, PA, PANODE);

                if (parameter == null)
                {
                    return NotFound("Parameter can not be found.");
                }

                // Delta records only the properties the client actually sent, and it is passed to
                // Update as received.
                rndvScPaOps.Update(bolFactory, parameter, arguments);
                // If Update throws, this line is never reached and the factory is disposed without
                // saving.
                bolFactory.SaveChanges();
            }

            return Ok("Update succeeded");

        }

        /// <summary>
        /// This is a read-only action, so it never calls SaveChanges.
        /// </summary>
        [HttpGet]
        [ODataRoute("RndvScPa({sc},{pg},{pgnode},{pa},{panode})/GetNextAvailableStatuses")]
        public IHttpActionResult GetNextAvailableStatuses([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE,
            [FromODataUri] decimal PA, [FromODataUri] decimal PANODE)
        {
            // A zero in any key part is treated as missing. It throws a plain Exception instead of
            // returning a 400 result.
            if (SC == 0 || PG == 0 || PGNODE == 0 || PA == 0 || PANODE == 0)
            {
                throw new Exception("Some parameters might be missing, this action must have ");
            }

            using (var bolFactory = CreateBusinessObjectFactory())
            {
                // This action checks the SampleStatus topic, while the other actions here check
                // SampleParameter.
                var result = FARAndLicenseCheck(bolFactory,
                            FunctionalAccessRights.APPLIC.Lims,
                            FunctionalAccessRights.FEATURE.Sample,
                            FunctionalAccessRights.TOPIC.SampleStatus);

                if (!string.IsNullOrEmpty(result))
                {
                    return Unauthorized(result);
                }

                // FirstOrDefault yields null when no row matches all five key fields, and that
                // value is passed to GetNextAvailableStatuses as is.
                var scPa = GetInternal(bolFactory).FirstOrDefault(x => x.SC == SC
                        && x.PG == PG
                        && x.PGNODE == PGNODE
                        && x.PA == PA
                        && x.PANODE == PANODE);

                var nextAvailableStatuses = new NextAvailableStatuses();
                var resDTOs = nextAvailableStatuses.GetNextAvailableStatuses(bolFactory, scPa);

                // The transition DTOs are mapped with CustomMapper, and the mapped result is
                // returned as the 200 body.
                return Ok(CustomMapper.MapStatusTransitionDtosToNextStatuses(resDTOs));
            }
        }

        [HttpPost]
        [ODataRoute("RndvScPa({sc},{pg},{pgnode},{pa},{panode})/ChangeStatus")]
        public IHttpActionResult ChangeStatus([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE,
            [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, NextStatus nextStatus)
        {
            // Besides the five key parts, a body with a non-null StatusTo is required.
            if (SC == 0 || PG == 0 || PGNODE == 0 || PA == 0 || PANODE == 0 || nextStatus == null || nextStatus.StatusTo == null)
            {
                throw new Exception("Some parameters might be missing, this action must have ");
            }

            using (var bolFactory = CreateBusinessObjectFactory())
            {
                var result = FARAndLicenseCheck(bolFactory,
                            FunctionalAccessRights.APPLIC.Lims,
                            FunctionalAccessRights.FEATURE.Sample,
                            FunctionalAccessRights.TOPIC.SampleParameter);
                

                if (!string.IsNullOrEmpty(result))
                {
                    return Unauthorized(result);
                }

                // A missing row is reported as 404 here, so scPa is never null when handed to
                // ChangeStatus.
                var scPa = GetInternal(bolFactory).FirstOrDefault(x => x.SC == SC
                        && x.PG == PG
                        && x.PGNODE == PGNODE
                        && x.PA == PA
                        && x.PANODE == PANODE);

                if (scPa == null)
                {
                    return NotFound("Parameter can not be found.");
                }

                var statusOps = new StatusModifier();
                // StatusTo is converted to decimal before the call, so a value that cannot be
                // converted throws before any status change. The comment is passed on unchanged.
                statusOps.ChangeStatus(bolFactory, scPa, Convert.ToDecimal(nextStatus.StatusTo), nextStatus.Comment);

                // Only reached when ChangeStatus returns normally, so the new status and its
                // comment are committed together.
                bolFactory.SaveChanges();
            }

            return Ok("Status change succeeded");
        }

        [HttpPost]
        [ODataRoute("RndvScPa({sc},{pg},{pgnode},{pa},{panode})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE,
            [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, NewAttribute newAttribute)
        {
            // The result is declared outside the using block so it can be returned after the
            // factory is disposed.
            NewAttributeResult attributeResult = null;
            using (var bolFactory = CreateBusinessObjectFactory())
            {
                var result = FARAndLicenseCheck(bolFactory,
                            FunctionalAccessRights.APPLIC.Lims,
                            FunctionalAccessRights.FEATURE.Sample,
                            FunctionalAccessRights.TOPIC.SampleParameter);

                if (!string.IsNullOrEmpty(result))
                {
                    return Unauthorized(result);
                }

                var rndvScPaOps = new RndvScPaOperations();
                // Unlike Update, there is no lookup or NotFound check here. The helper takes the
                // raw key values, and whatever it returns becomes the 200 body.
                attributeResult = rndvScPaOps.AddAttributeToSampleParameter(bolFactory, SC, PG, PGNODE, PA, PANODE, newAttribute);

                bolFactory.SaveChanges();
            }
            return Ok(attributeResult);
        }

        [HttpPost]
        [ODataRoute("RndvScPa({sc},{pg},{pgnode},{pa},{panode})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE,
            [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, AttributeToRemove attribute)
        {
            using (var bolFactory = CreateBusinessObjectFactory())
            {
                var result = FARAndLicenseCheck(bolFactory,
                            FunctionalAccessRights.APPLIC.Lims,
                            FunctionalAccessRights.FEATURE.Sample,
                            FunctionalAccessRights.TOPIC.SampleParameter);

                if (!string.IsNullOrEmpty(result))
                {
                    return Unauthorized(result);
                }

                var rndvScPaOps = new RndvScPaOperations();
                // False means the attribute was not found.
                var wasSuccess = rndvScPaOps.RemoveAttributeFromSampleParameter(bolFactory, SC, PG, PGNODE, PA, PANODE, attribute);

                if (!wasSuccess)
                {
                    // SaveChanges is skipped on this path, so nothing tracked by the factory is
                    // committed.
                    return BadRequest("The attribute was not found!");
                }

                bolFactory.SaveChanges();
            }

            return Ok("Attribute removed successfully");
        }

        [HttpPost]
        [ODataRoute("RndvScPa({sc},{pg},{pgnode},{pa},{panode})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal SC, [FromODataUri] decimal PG, [FromODataUri] decimal PGNODE,
            [FromODataUri] decimal PA, [FromODataUri] decimal PANODE, AttributeValue attribute)
        {
            using (var bolFactory = CreateBusinessObjectFactory())
            {
                var result = FARAndLicenseCheck(bolFactory,
                            FunctionalAccessRights.APPLIC.Lims,
                            FunctionalAccessRights.FEATURE.Sample,
                            FunctionalAccessRights.TOPIC.SampleParameter);

                if (!string.IsNullOrEmpty(result))
                {
                    return Unauthorized(result);
                }

                var rndvScPaOps = new RndvScPaOperations();
                // As in RemoveAttribute, a false result returns 400 and skips SaveChanges.
                var wasSuccess = rndvScPaOps.UpdateSampleParameterAttribute(bolFactory, SC, PG, PGNODE, PA, PANODE, attribute);

                if (!wasSuccess)
                {
                    return BadRequest("The attribute was not found!");
                }

                bolFactory.SaveChanges();
            }

            return Ok("Update succeeded");
        }
    }
}
