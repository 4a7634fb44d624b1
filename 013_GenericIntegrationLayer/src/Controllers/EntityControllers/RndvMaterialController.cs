/*
 * Exposes material creation, update, ERP import and attribute and plant maintenance as OData POST
 * actions on top of the generic material entity controller. Each action opens one business object
 * factory for the request and runs the functional access check against it. It then hands the work
 * to a new RndvMaterialOperations instance that uses the same factory, and calls SaveChanges only
 * after that work succeeds. An early return inside the using block, for refused access or a false
 * operation result, leaves SaveChanges uncalled, and the factory is disposed on every path. The
 * two create actions check the creating topic, and every other action checks the editing topic.
 */
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Helpers.FARAuthorizer;
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Routing;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.Common.Enums;
using RnD.Model.BaseTypes;
using RnD.Model.EF;
using System;
using System.Linq;
using System.Web.Http;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// Material Data Controller
    /// </summary>
    public class RndvMaterialController : EntityODataController<RndvMaterialOpenFARAuthorizer, RndvMaterial>
    {
        /// <summary>
        /// Used to create a Material record in the Belmebex DB and Raw Material Schema
        /// </summary>
        [HttpPost]
        [ODataRoute("CreateMaterial")]
        public IHttpActionResult CreateMaterial(MaterialArguments arguments)
        {
            // Model validation runs before the factory is created, so an invalid body returns 400
            // with the collected errors without opening a factory or checking access rights.
            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            // Only the id and MA_VALUE go into this response, while the external-material actions
            // also return description, unit of measure and source.
            MaterialResponse resultResponse = new MaterialResponse();
            // The factory is the unit of work for the whole request: the access check, the
            // operation and SaveChanges all use it. Its disposal runs on every exit from the
            // block, including the early Unauthorized return.
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                // FARAndLicenseCheck reports a refusal as a non-empty message for the RND
                // application, material feature and creating topic passed here; null or empty lets
                // the request go on.
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_CREATING);
                
                // A refusal returns 401 with the check's message before any operation runs or
                // SaveChanges is reached.
                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }
                
                // A new operations object is created per request and given the same factory, so
                // its changes belong to the unit of work saved below.
                var logic = new RndvMaterialOperations();
                var resultMaterial = logic.Create(businessObjectFactory, arguments);
                // The response is filled from the returned entity before SaveChanges runs, and no
                // try/catch surrounds this action, so exceptions from Create or SaveChanges
                // propagate out of it.
                resultResponse.MA = resultMaterial.ID;
                resultResponse.MA_VALUE = resultMaterial.MaterialValue;

                // SaveChanges is the only commit point; if it throws, the prepared response is
                // never returned.
                businessObjectFactory.SaveChanges();
            }

            // Ok is reached only after the using block has disposed the factory, which on this
            // path means SaveChanges completed without throwing.
            return Ok(resultResponse);
        }

        /// <summary>
        /// Used to update a Material record in the Belmebex DB and Raw Material Schema.
        /// Attributes and Plants can be edited through other methods.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/UpdateMaterial")]
        public IHttpActionResult UpdateMaterial([FromODataUri] decimal MA, MaterialArguments arguments)
        {
            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            MaterialResponse resultResponse = new MaterialResponse();

            // Unlike the create actions, this action catches any exception from factory creation,
            // the access check, UpdateMaterial or SaveChanges and turns it into a 400 whose text
            // is the message prefixed with "An error occurred: ".
            try
            {
                using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
                {
                    // The Unauthorized result below is an ordinary return, not an exception, so
                    // the catch does not turn it into a 400.
                    string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                                FunctionalAccessRights.APPLIC.RND,
                                                                FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                                FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                    if (!string.IsNullOrEmpty(validationResult))
                    {
                        return Unauthorized(validationResult);
                    }

                    var logic = new RndvMaterialOperations();
                    // MA comes from the RndvMaterial key in the route and is passed together with
                    // the body arguments; the ID and MaterialValue of the returned entity are
                    // echoed back.
                    var resultMaterial = logic.UpdateMaterial(businessObjectFactory, MA, arguments);

                    resultResponse.MA = resultMaterial.ID;
                    resultResponse.MA_VALUE = resultMaterial.MaterialValue;
                    
                    businessObjectFactory.SaveChanges();
                }
            }
            catch (Exception ex)
            {
                // The catch runs after the using block has already disposed the factory, so
                // nothing is saved here; the caller receives only the message text.
                return BadRequest("An error occurred: " + ex.Message);
            }

            return Ok(resultResponse);
        }

        /// <summary>
        /// Only used to create a brand new external plant custom material. For other scenarios please use EXTERNAL_SOLUTIONCREATION.
        /// </summary>
        [HttpPost]
        [ODataRoute("CreateExternalMaterial")]
        public IHttpActionResult CreateExternalMaterial(ExternalMaterialArguments arguments)
        {
            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            // ExternalMaterialResponse carries more of the result than MaterialResponse: the
            // description, base unit of measure and material source besides the id and value.
            ExternalMaterialResponse resultResponse = new ExternalMaterialResponse();
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                // Creating an external material is checked against the same creating topic as
                // CreateMaterial.
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_CREATING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // The whole ExternalMaterialArguments body goes to CreateExternalMaterial; with no
                // try/catch here, its exceptions and those of SaveChanges propagate.
                var resultMaterial = logic.CreateExternalMaterial(businessObjectFactory, arguments);
                resultResponse.MA = resultMaterial.ID;
                resultResponse.MA_VALUE = resultMaterial.MaterialValue;
                resultResponse.DESCRIPTION = resultMaterial.Description;
                resultResponse.BASE_UOM = resultMaterial.BaseUom;
                resultResponse.MA_SOURCE = resultMaterial.MaterialSource;

                businessObjectFactory.SaveChanges();
            }

            return Ok(resultResponse);
        }

        /// <summary>
        /// This function can be used to replace a custom external material that doesn't have a 
        /// functional MOD_MARIND_ERP_PLANT plant with an equivalent ERP record.
        /// </summary>
        [HttpPost]
        [ODataRoute("ImportMaterialFromERP")]
        public IHttpActionResult ImportMaterialFromERP(ImportMaterialArguments arguments)
        {
            if (!ModelState.IsValid)
            {
                return BadRequest(ValidationHelpers.GetValidationErrors(ModelState));
            }

            // The import reuses ExternalMaterialResponse and fills the same five fields as
            // CreateExternalMaterial.
            ExternalMaterialResponse resultResponse = new ExternalMaterialResponse();
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                // The import is checked against the editing topic, not the creating one, even
                // though it returns a material entity as the create actions do.
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // The arguments object is unpacked field by field, from OLD_MA_VALUE and
                // NEW_ERP_CODE through PLANTS and TRANSLATIONS, in the order of the operation's
                // parameters.
                var resultMaterial = logic.ImportMaterialFromERP(businessObjectFactory, arguments.OLD_MA_VALUE, arguments.NEW_ERP_CODE,
                    arguments.DESCRIPTION, arguments.MA_SOURCE, arguments.UNIT_OF_MEASURE, arguments.PLANTS, arguments.TRANSLATIONS);
                resultResponse.MA = resultMaterial.ID;
                resultResponse.MA_VALUE = resultMaterial.MaterialValue;
                resultResponse.DESCRIPTION = resultMaterial.Description;
                resultResponse.BASE_UOM = resultMaterial.BaseUom;
                resultResponse.MA_SOURCE = resultMaterial.MaterialSource;

                businessObjectFactory.SaveChanges();
            }

            return Ok(resultResponse);
        }

        /// <summary>
        /// Used to add new raw material attributes to a material record.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/AddAttribute")]
        public IHttpActionResult AddAttribute([FromODataUri] decimal MA, NewAttribute newAttribute)
        {
            // Starts as null but is assigned by AddAttributeToMaterial before the only Ok return,
            // so the response body is whatever that call returns. This action and the attribute
            // and plant actions after it skip the ModelState check and pass the bound body on as
            // is.
            NewAttributeResult resultAttribute = null;
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // No result check follows, unlike the update and remove actions that test a
                // boolean; the returned value is saved and sent back directly.
                resultAttribute = logic.AddAttributeToMaterial(businessObjectFactory, MA, newAttribute);

                businessObjectFactory.SaveChanges();
            }

            return Ok(resultAttribute);
        }

        /// <summary>
        /// Used to update a raw material attribute of a material record.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/UpdateAttribute")]
        public IHttpActionResult UpdateAttribute([FromODataUri] decimal MA, AttributeValue attribute)
        {
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }
                
                var logic = new RndvMaterialOperations();
                // A false result means the attribute was not found; that path returns 400 and
                // leaves SaveChanges uncalled.
                var result = logic.UpdateMaterialAttribute(businessObjectFactory, MA, attribute);
                
                if (!result)
                {
                    return BadRequest("The attribute was not found!");
                }

                businessObjectFactory.SaveChanges();
            }
                
            // On success the body is a fixed text message, not the updated attribute or material.
            return Ok("Update succeeded");
        }

        /// <summary>
        /// Used to remove a material attribute from a record.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/RemoveAttribute")]
        public IHttpActionResult RemoveAttribute([FromODataUri] decimal MA, AttributeToRemove attribute)
        {
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // Removal follows the same rule: false gives a 400 with no save, and true leads on
                // to SaveChanges.
                var result = logic.RemoveMaterialAttribute(businessObjectFactory, MA, attribute);

                if (!result)
                {
                    return BadRequest("The attribute was not found!");
                }

                businessObjectFactory.SaveChanges();
            }

            return Ok("Attribute removed successfully");
        }

        /// <summary>
        /// Used to add a plant view to a material record.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/AddPlant")]
        public IHttpActionResult AddPlant([FromODataUri] decimal MA, MaterialPlant materialPlant)
        {
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // Any false result from AddPlantToMaterial is reported with the same "not found"
                // text, and nothing is saved.
                var result = logic.AddPlantToMaterial(businessObjectFactory, MA, materialPlant);

                if (!result)
                {
                    return BadRequest("The plant was not found!");
                }

                businessObjectFactory.SaveChanges();
            }

            return Ok("Plant added successfully");
        }

        /// <summary>
        /// Used to update a plant assignment to a material record.
        /// This will edit the chosen plant assignment, it will not update all existing plants.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/UpdatePlant")]
        public IHttpActionResult UpdatePlant([FromODataUri] decimal MA, MaterialPlant materialPlant)
        {
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // The single MaterialPlant from the body is passed with the route key; a false
                // result becomes 400 and skips the save.
                var result = logic.UpdatePlant(businessObjectFactory, MA, materialPlant);

                if (!result)
                {
                    return BadRequest("The plant was not found!");
                }

                businessObjectFactory.SaveChanges();
            }

            return Ok("The plant was updated");
        }

        /// <summary>
        /// Used to remove a plant assignment from a material record.
        /// </summary>
        [HttpPost]
        [ODataRoute("RndvMaterial({ma})/RemovePlant")]
        public IHttpActionResult RemovePlant([FromODataUri] decimal MA, MaterialPlant materialPlant)
        {
            using (IEventAwareObjectFactory businessObjectFactory = CreateBusinessObjectFactory())
            {
                string validationResult = FARAndLicenseCheck(businessObjectFactory,
                                                            FunctionalAccessRights.APPLIC.RND,
                                                            FunctionalAccessRights.FEATURE.RND_MATERIAL,
                                                            FunctionalAccessRights.TOPIC.RND_MATERIAL_EDITING);

                if (!string.IsNullOrEmpty(validationResult))
                {
                    return Unauthorized(validationResult);
                }

                var logic = new RndvMaterialOperations();
                // RemovePlant takes the same MaterialPlant body type as AddPlant and UpdatePlant;
                // false means no matching plant and skips the save.
                var result = logic.RemovePlant(businessObjectFactory, MA, materialPlant);

                if (!result)
                {
                    return BadRequest("The plant was not found!");
                }

                // As in every action here, SaveChanges runs last inside the using block, so the
                // success message is returned only after it completes.
                businessObjectFactory.SaveChanges();
            }

            return Ok("Plant removed successfully");
        }
    }
}
