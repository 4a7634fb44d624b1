/*
 * Adds three POST OData actions to the RndvDc entity controller that add, update and remove an
 * attribute of the document identified by DC and VERSION. Each action works in its own factory,
 * created and disposed per call. It checks the RecipeDevelopment license and the MassTab /
 * CreateEditCManageD right, confirms the document exists, and performs the change through
 * RndvDcOperations. SaveChanges is called only after all of that succeeds, so an unauthorized
 * caller, a missing document or a missing attribute leaves nothing saved.
 */
using System.Web.Http;
using RALSATO.Common;
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvDcController : EntityODataController<RndvDcOpenFARAuthorizer, RndvDc>
    {
        
        [HttpPost]
        [ODataRoute("RndvDc({dc},{version})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal DC, [FromODataUri] decimal VERSION, NewAttribute newAttribute)
        {
            // Declared outside the using block so the result can still be returned after the
            // factory is disposed.
            NewAttributeResult attributeResult = null;
            // A fresh factory is used instead of the one cached for Get, and the using block
            // disposes it on every exit path, including early returns.
            using (var uow = CreateBusinessObjectFactory())
            {
                string authorizationMessage = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RecipeDevelopment, FunctionalAccessRights.FEATURE.MassTab, FunctionalAccessRights.TOPIC.CreateEditCManageD);
                if (!string.IsNullOrEmpty(authorizationMessage))
                    return Unauthorized(authorizationMessage);

                RndvDcOperations modelOperations = new RndvDcOperations();

                //if the document does not exist, no point to continue.
                var document = modelOperations.GetDocument(uow, DC, VERSION);
                if (document == null)
                    return NotFound($"The document was not found!");

                // Unlike update and remove, this call yields no found flag, so its result is
                // returned to the caller as it comes.
                attributeResult = modelOperations.AddDocumentAttribute(uow, DC, VERSION, newAttribute);

                // Persists the change only once authorization, the existence check and the
                // operation have all succeeded.
                uow.SaveChanges(null, true);
            }
            return Ok(attributeResult);
        }

        [HttpPost]
        [ODataRoute("RndvDc({dc},{version})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal DC, [FromODataUri] decimal VERSION, AttributeValue attribute)
        {

            using (var uow = CreateBusinessObjectFactory())
            {
                string authorizationMessage = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RecipeDevelopment, FunctionalAccessRights.FEATURE.MassTab, FunctionalAccessRights.TOPIC.CreateEditCManageD);
                if (!string.IsNullOrEmpty(authorizationMessage))
                    return Unauthorized(authorizationMessage);

                RndvDcOperations modelOperations = new RndvDcOperations();

                //if the document does not exist, no point to continue.
                var document = modelOperations.GetDocument(uow, DC, VERSION);
                if (document == null)
                    return NotFound($"The document was not found!");

                bool updated = modelOperations.UpdateDocumentAttribute(uow, DC, VERSION, attribute);
                // False from the operation means the attribute was not found; the method returns a
                // bad request and saves nothing.
                if (!updated)
                    return BadRequest("The attribute was not found!");

                uow.SaveChanges(null, true);
            }
            return Ok("Update succeeded");
        }

        [HttpPost]
        [ODataRoute("RndvDc({dc},{version})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal DC, [FromODataUri] decimal VERSION, AttributeToRemove attribute)
        {
            using (var uow = CreateBusinessObjectFactory())
            {
                string authorizationMessage = FARAndLicenseCheck(uow, FunctionalAccessRights.APPLIC.RecipeDevelopment, FunctionalAccessRights.FEATURE.MassTab, FunctionalAccessRights.TOPIC.CreateEditCManageD);
                if (!string.IsNullOrEmpty(authorizationMessage))
                    return Unauthorized(authorizationMessage);

                RndvDcOperations modelOperations = new RndvDcOperations();

                //if the document does not exist, no point to continue.
                var document = modelOperations.GetDocument(uow, DC, VERSION);
                if (document == null)
                    return NotFound($"The document was not found!");

                // Same flow as update: false returns a bad request before SaveChanges, so nothing
                // is persisted.
                bool updated = modelOperations.RemoveDocumentAttribute(uow, DC, VERSION, attribute);
                if (!updated)
                    return BadRequest("The attribute was not found!");

                uow.SaveChanges(null, true);
            }
            return Ok("Attribute removed successfully");
        }
    }
}
