/*
 * Creates, imports and maintains materials and their attributes and plant links. Lookup and ERP
 * import go through the customization factory's AdvancedAPI; creation, updates, attributes and
 * plants go through bof.Belmebex. Both create paths and UpdateMaterial make a material, keep a
 * second copy as the "original", change only the first, and pass both to Belmebex UpdateMaterial.
 * Plant arguments become MaterialLocationFullDTO through three overloads of
 * GetMaterialLocationFullDTO. Translations go through GetTranslationsFromArguments, which stores
 * every description under the DESCRIPTION key.
 */
using RALSATO.Common.Models;
using RnD.Common;
using System.Linq;
using RnD.Common.Interfaces;
using RnD.Common.Utilities;
using RnD.Model;
using RnD.BusinessLayer.Interfaces;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.BusinessLayer.Interfaces.Model;
using System;
using System.Collections.Generic;

namespace RALSATO.Common.Operations
{
    // RnD.Common.Enums inside the namespace: its EnumExtensions operators, which rewrite enum comparisons, are preferred to System.Linq's.
    using RnD.Common.Enums;
    /// <summary>
    /// Material operations on top of the customization and Belmebex services: creation, ERP
    /// import, and maintenance of attributes and plant links. Lookup failures give false rather
    /// than an exception, except in UpdateMaterial.
    /// </summary>
    public class RndvMaterialOperations : EntityOperations
    {
        /// <summary>
        /// Every localized property built by GetTranslationsFromArguments uses this key. Only the
        /// DESCRIPTION of each argument entry is carried over.
        /// </summary>
        private const string MATERIAL_LOCALIZABLE_PROPERTY_NAME = "DESCRIPTION";
        /// <summary>
        /// AddPlantToMaterial rejects any location whose LocationType differs from this value.
        /// </summary>
        private static readonly decimal DefaultPlantLocationType = 1000000; // PLANT

        /// <summary>
        /// The explicit cast needs the factory to implement RnD.ICustomizationObjectFactory;
        /// otherwise it throws InvalidCastException.
        /// </summary>
        public IMaterial GetMaterial(IEventAwareObjectFactory bof, decimal materialId)
        {
            return ((RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI.Material.GetMaterial(materialId);
        }

        public IMaterial ImportMaterialFromERP(IEventAwareObjectFactory bof, string oldELRIVELCode, string newERPCode, string description, string ma_source, string unitOfMeasurement, List<MaterialPlant> plants, List<MaterialTranslationArguments> translations)
        {
            // Plants whose SHORT_DESC is empty or only whitespace are dropped. For example, " P1 "
            // is kept and "   " is skipped. SHORT_DESC must not be null, because Trim is called on
            // it. The single-argument overload is used, so no location ID or header fields are
            // set.
            List<IMaterialLocationFull> materialLocations = plants.Where(plant => !string.IsNullOrEmpty(plant.SHORT_DESC.Trim())).Select<MaterialPlant, IMaterialLocationFull>(plant => GetMaterialLocationFullDTO(plant)).ToList();
            var customizationObjectFactory = (RnD.ICustomizationObjectFactory)bof.GetCustomizationObjectFactory;
            // translations must not be null here, because GetTranslationsFromArguments enumerates
            // it directly. CreateExternalMaterial checks for null first.
            var convertedTranslations = GetTranslationsFromArguments(translations);
            // unitOfMeasurement is passed before ma_source, which is the reverse of this method's
            // own parameter order.
            return customizationObjectFactory.AdvancedAPI.Material.ImportMaterialFromERP(oldELRIVELCode, newERPCode, description, unitOfMeasurement, ma_source, materialLocations, convertedTranslations);
        }

        /// <summary>
        /// Sets the ERP code, description, source and base unit as given. Unlike Create, BaseUom is
        /// not checked against the known units.
        /// </summary>
        public MaterialDTO CreateExternalMaterial(IEventAwareObjectFactory bof, ExternalMaterialArguments arguments)
        {
            // To be able to create a Material, first create an empty one
            // Note: This way of doing things is a bit odd, but it's how belmebex service works (it needs the original object)
            MaterialDTO material = bof.Belmebex.Material.CreateMaterial("", "");

            // Taken before any field is set, so the original still holds the empty material's
            // values. Copy carries scalar fields only, so the original's Plants and Translations
            // are whatever a new MaterialDTO holds.
            MaterialDTO originalMaterial = Copy(material);

            // Uses the same blank-SHORT_DESC filter and non-null precondition as
            // ImportMaterialFromERP.
            var materialLocations = arguments.PLANTS.Where(plant => !string.IsNullOrEmpty(plant.SHORT_DESC.Trim())).Select(plant => GetMaterialLocationFullDTO(plant)).ToList();

            material.MaterialValue = arguments.NEW_ERP_CODE;
            material.Description = arguments.DESCRIPTION;
            material.MaterialSource = arguments.MA_SOURCE;
            material.BaseUom = arguments.UNIT_OF_MEASURE;
            // The plant list handed to Belmebex carries only plant-specific fields and no location
            // IDs.
            material.Plants = bof.Belmebex.Material.GetPlantsForCreateExternalMaterial(materialLocations);
            // A null TRANSLATIONS gives an empty list here rather than an exception.
            material.Translations = GetTranslationsForCreateExternalMaterial(arguments.TRANSLATIONS);

            // Belmebex gets both the filled material and the untouched original, so it can tell
            // which fields changed.
            bof.Belmebex.Material.UpdateMaterial(material, originalMaterial);

            // The returned object is the locally filled instance; it is not re-read after the
            // save.
            return material;
        }

        /// <summary>
        /// Sets value, description, conversion fields, units and active flag. It sets no plants or
        /// translations.
        /// </summary>
        public MaterialDTO Create(IEventAwareObjectFactory bof, MaterialArguments arguments)
        {
            // To be able to create a Material, first create an empty one
            // Note: This way of doing things is a bit odd, but it's how belmebex service works (it needs the original object)
            MaterialDTO material = bof.Belmebex.Material.CreateMaterial("", "");

            MaterialDTO originalMaterial = Copy(material);
            // Units are matched with Equals, so only an exact match is accepted.
            var units = bof.Utilities.GetUnits();
            material.MaterialValue = arguments.MA_VAL;
            material.Description = arguments.DESCRIPTION;
            material.BaseConvFactor = arguments.BASE_CONV_FACTOR;
            material.BaseQuantity = arguments.BASE_QUANTITY;
            var baseToUnit = units.FirstOrDefault(u => u.Equals(arguments.BASE_TO_UNIT));
            // An unknown or null BASE_TO_UNIT stores an empty string. For example, "XYZ" with no
            // such unit gives "".
            material.BaseToUnit = baseToUnit ?? string.Empty;
            var baseUnit = units.FirstOrDefault(u => u.Equals(arguments.BASE_UOM));
            material.BaseUom = baseUnit ?? string.Empty;
            // A missing ACTIVE creates an active material. true gives True, false gives False, and
            // null gives True.
            material.IsActive = arguments.ACTIVE.HasValue ? (arguments.ACTIVE.Value ? NullableBool.True : NullableBool.False) : NullableBool.True;

            bof.Belmebex.Material.UpdateMaterial(material, originalMaterial);

            return material;
        }

        /// <summary>
        /// Unlike the other lookups in this class, a missing material throws instead of returning
        /// false. MaterialValue and MaterialSource are never changed here.
        /// </summary>
        public MaterialDTO UpdateMaterial(IEventAwareObjectFactory bof, decimal MA, MaterialArguments arguments)
        {
            var material = bof.Belmebex.Material.GetFull(MA);
            if (material == null)
            {
                throw new Exception("The material can not be found");
            }
            // Save a copy of the material as it is now (this is used to determine what changed)
            MaterialDTO originalMaterial = bof.Belmebex.Material.GetFull(MA);
            var units = bof.Utilities.GetUnits();
            // Each null argument keeps the stored value. For example, DESCRIPTION null with a
            // stored "Steel" leaves "Steel".
            material.Description = arguments.DESCRIPTION ?? material.Description;
            material.BaseConvFactor = arguments.BASE_CONV_FACTOR ?? material.BaseConvFactor;
            material.BaseQuantity = arguments.BASE_QUANTITY ?? material.BaseQuantity;
            var baseToUnit = units.FirstOrDefault(u => u.Equals(arguments.BASE_TO_UNIT));
            // A unit that is not in the unit list keeps the stored unit, so these two fields
            // cannot be cleared through this method.
            material.BaseToUnit = baseToUnit ?? material.BaseToUnit;
            var baseUnit = units.FirstOrDefault(u => u.Equals(arguments.BASE_UOM));
            material.BaseUom = baseUnit ?? material.BaseUom;
            // Like the other fields, IsActive keeps the stored value when ACTIVE is null.
            material.IsActive = arguments.ACTIVE.HasValue ? (arguments.ACTIVE.Value ? NullableBool.True : NullableBool.False) : material.IsActive;

            bof.Belmebex.Material.UpdateMaterial(material, originalMaterial);

            return material;
        }

        /// <summary>
        /// Copies only scalar fields, so Plants and Translations are not part of the snapshot.
        /// </summary>
        private MaterialDTO Copy(MaterialDTO source)
        {
            return new MaterialDTO
            {
                BaseConvFactor = source.BaseConvFactor,
                BaseQuantity = source.BaseQuantity,
                BaseToUnit = source.BaseToUnit,
                BaseUom = source.BaseUom,
                DateImported = source.DateImported,
                Description = source.Description,
                ID = source.ID,
                IsActive = source.IsActive,
                LogHistory = source.LogHistory,
                MaterialSource = source.MaterialSource,
                MaterialValue = source.MaterialValue,
                StatusStyle1 = source.StatusStyle1
            };
        }

        /// <summary>
        /// The header with the given SHORT_DESC serves as a template. Its value and parent are set
        /// before it is assigned. The header must exist, and the result must carry a Sequence,
        /// because Sequence.Value is read without a check.
        /// </summary>
        public NewAttributeResult AddAttributeToMaterial(IEventAwareObjectFactory uow, decimal materialId, NewAttribute newAttribute)
        {
            AttributeDTO newAttributeDTO = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            newAttributeDTO.Value = newAttribute.VALUE;
            newAttributeDTO.ParentId = materialId;

            AttributeDTO addResult = uow.Belmebex.MaterialAttributes.AssignAttribute(newAttributeDTO);

            return new NewAttributeResult() { AUSEQ = addResult.Sequence.Value, VALUE = addResult.Value, SHORT_DESC = addResult.ShortDescription };
        }


        public bool UpdateMaterialAttribute(IEventAwareObjectFactory uow, decimal materialId, AttributeValue attribute)
        {
            var headerAttributes = uow.Belmebex.MaterialAttributes.GetHeaders(materialId).ToList();
            if (headerAttributes == null) return false;

            // An attribute matches only if its sequence equals AUSEQ and its parent is this
            // material. For example, AUSEQ 3 on another material's header gives false.
            var headerAttribute = headerAttributes.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == materialId);
            if (headerAttribute == null) return false;

            headerAttribute.Value = attribute.VALUE;

            // Only Value is changed; every other header field is sent back as it was read.
            uow.Belmebex.MaterialAttributes.UpdateAttribute(headerAttribute);

            return true;
        }


        public bool RemoveMaterialAttribute(IEventAwareObjectFactory uow, decimal materialId, AttributeToRemove attribute)
        {
            // Here there is no ToList, so a null from GetHeaders returns false.
            var headerAttributes = uow.Belmebex.MaterialAttributes.GetHeaders(materialId);
            if (headerAttributes == null) return false;
            // Uses the same AUSEQ and parent match as UpdateMaterialAttribute.
            var headerAttribute = headerAttributes.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == materialId);
            if (headerAttribute == null) return false;

            uow.Belmebex.MaterialAttributes.DeleteAttribute(headerAttribute);

            return true;
        }

        /// <summary>
        /// Returns false when the material is missing or has no ID, when no location has that
        /// SHORT_DESC, or when the location is not of the plant type.
        /// </summary>
        public bool AddPlantToMaterial(IEventAwareObjectFactory uow, decimal materialId, MaterialPlant plant)
        {
            var material = uow.Belmebex.Material.GetFull(materialId);
            if (material == null || material.ID == null)
            {
                return false;
            }

            var locationFull = uow.Location.GetFull(plant.SHORT_DESC);

            if (locationFull == null || locationFull.LocationType != DefaultPlantLocationType) return false;

            // Header fields come from the location found, and plant-specific fields come from the
            // argument.
            var materialPlant = GetMaterialLocationFullDTO(locationFull, plant);

            uow.Belmebex.MaterialPlants.AddPlant(materialPlant, material);

            return true;
        }

        public bool RemovePlant(IEventAwareObjectFactory uow, decimal materialId, MaterialPlant plant)
        {
            var material = uow.Belmebex.Material.GetFull(materialId);
            if (material == null || !material.ID.HasValue)
            {
                return false;
            }

            var plants = material.Plants.ToList();

            // Matches an existing plant link by exact ShortDescription. A plant that is not linked
            // returns false.
            var innerPlant = material.Plants.FirstOrDefault(p => p.ShortDescription == plant.SHORT_DESC);
            if (innerPlant == null) return false;

            // Header fields come from the existing link, and plant fields come from the argument,
            // so the argument's values are sent along with the removal.
            var materialPlant = GetMaterialLocationFullDTO(innerPlant, plant);


            uow.Belmebex.MaterialPlants.RemovePlant(materialPlant, material);

            return true;
        }

        /// <summary>
        /// Finds the link in the same way as RemovePlant. Every plant-specific field is taken from
        /// the argument as given, not merged with the stored link.
        /// </summary>
        public bool UpdatePlant(IEventAwareObjectFactory uow, decimal materialId, MaterialPlant plant)
        {
            var material = uow.Belmebex.Material.GetFull(materialId);
            if (material == null || !material.ID.HasValue)
            {
                return false;
            }
            var plants = material.Plants.ToList();

            var innerPlant = material.Plants.FirstOrDefault(p => p.ShortDescription == plant.SHORT_DESC);
            if (innerPlant == null) return false;

            var materialPlant = GetMaterialLocationFullDTO(innerPlant, plant);

            uow.Belmebex.MaterialPlants.UpdatePlant(materialPlant, material);

            return true;
        }

        /// <summary>
        /// Wraps each converted translation in a TranslationDTO with the same language and
        /// properties. A null argument list gives an empty list.
        /// </summary>
        private List<TranslationDTO> GetTranslationsForCreateExternalMaterial(List<MaterialTranslationArguments> arguments)
        {
            var result = new List<TranslationDTO>();
            if (arguments != null)
            {
                foreach (var argument in GetTranslationsFromArguments(arguments))
                {
                    var addTranslation = new TranslationDTO
                    {
                        LanguageId = argument.LanguageId,
                        LocalizedProperties = argument.LocalizedProperties
                    };
                    result.Add(addTranslation);
                }
            }

            return result;
        }

        /// <summary>
        /// Builds one Translation per argument and one DESCRIPTION pair per LOCALIZABLE_PROPERTIES
        /// entry. For example, language 1 with descriptions "A" and "B" gives [(DESCRIPTION, "A"),
        /// (DESCRIPTION, "B")]. Both lists must not be null.
        /// </summary>
        private List<RnD.Common.Interfaces.ITranslation> GetTranslationsFromArguments(List<MaterialTranslationArguments> arguments)
        {
            var result = new List<RnD.Common.Interfaces.ITranslation>();
            foreach (var argument in arguments)
            {
                var addTranslation = new Translation();
                addTranslation.LanguageId = argument.LANGUAGE_ID;
                addTranslation.LocalizedProperties = new List<CustomKeyValuePair<string, string>>();
                foreach (var val in argument.LOCALIZABLE_PROPERTIES)
                {
                    CustomKeyValuePair<string, string> addVal = new CustomKeyValuePair<string, string>();
                    addVal.Key = MATERIAL_LOCALIZABLE_PROPERTY_NAME;
                    addVal.Value = val.DESCRIPTION;

                    addTranslation.LocalizedProperties.Add(addVal);
                }

                result.Add(addTranslation);
            }

            return result;
        }

        /// <summary>
        /// Copies the location header fields, including ID, type, lifecycle and status, into a new
        /// material-plant DTO. It sets no plant-specific fields.
        /// </summary>
        private MaterialLocationFullDTO GetMaterialLocationFullDTO(LocationHeaderDTO locationHeaderDTO)
        {
            MaterialLocationFullDTO materialPlant = new MaterialLocationFullDTO();

            materialPlant.ID = locationHeaderDTO.ID;
            materialPlant.ShortDescription = locationHeaderDTO.ShortDescription;
            materialPlant.Description = locationHeaderDTO.Description;
            materialPlant.LocationType = locationHeaderDTO.LocationType;
            materialPlant.TimeZone = locationHeaderDTO.TimeZone;
            materialPlant.EffectiveFrom = locationHeaderDTO.EffectiveFrom;
            materialPlant.EffectiveTill = locationHeaderDTO.EffectiveTill;
            materialPlant.LogHistory = locationHeaderDTO.LogHistory;
            materialPlant.UNIQUE_ID = locationHeaderDTO.UNIQUE_ID;
            materialPlant.ObjectType = locationHeaderDTO.ObjectType;
            materialPlant.LifecycleVersion = locationHeaderDTO.LifecycleVersion;
            materialPlant.LifeCycleDescription = locationHeaderDTO.LifeCycleDescription;
            materialPlant.StatusStyle1 = locationHeaderDTO.StatusStyle1;
            materialPlant.LifeCycle = locationHeaderDTO.LifeCycle;
            materialPlant.Status = locationHeaderDTO.Status;
            materialPlant.Active = locationHeaderDTO.Active;
            materialPlant.AllowModify = locationHeaderDTO.AllowModify;
            materialPlant.StatusDescription = locationHeaderDTO.StatusDescription;

            return materialPlant;
        }

        private MaterialLocationFullDTO GetMaterialLocationFullDTO(LocationHeaderDTO locationHeaderDTO, MaterialPlant plant)
        {
            // Starts from the header copy, then overwrites ShortDescription with the argument's
            // SHORT_DESC and fills the plant-specific fields.
            MaterialLocationFullDTO materialPlant = GetMaterialLocationFullDTO(locationHeaderDTO);

            materialPlant.ShortDescription = plant.SHORT_DESC;
            materialPlant.IssueUOM = plant.ISSUE_UOM;
            materialPlant.AssemblyScrap = plant.ASSEMBLY_SCRAP;
            materialPlant.ComponentScrap = plant.COMPONENT_SCRAP;
            materialPlant.LeadTimeOffset = plant.LEAD_TIME_OFFSET;
            materialPlant.RelevencyToCosting = plant.RELEVENCY_TO_COSTING;
            materialPlant.BulkMaterial = plant.BULK_MATERIAL;
            materialPlant.ItemCategory = plant.ITEM_CATEGORY;
            materialPlant.IssueLocation = plant.ISSUE_LOCATION;
            materialPlant.DiscontinuationIndicator = plant.DISCONTINUATION_INDICATOR;
            materialPlant.DiscontinuationDate = plant.DISCONTINUATION_DATE;
            materialPlant.OperationalStep = plant.OPERATIONAL_STEP;
            materialPlant.ComponentScrapSync = plant.COMPONENT_SCRAP_SYNC;
            materialPlant.ActualStatus = plant.ACTUAL_STATUS;
            materialPlant.PlannedStatus = plant.PLANNED_STATUS;

            return materialPlant;
        }

        /// <summary>
        /// Fills only plant-specific fields and ShortDescription, so ID and header fields keep
        /// their defaults. Import and external creation pass these lists on.
        /// </summary>
        private MaterialLocationFullDTO GetMaterialLocationFullDTO(MaterialPlant plant)
        {
            MaterialLocationFullDTO materialPlant = new MaterialLocationFullDTO();

            materialPlant.ShortDescription = plant.SHORT_DESC;
            materialPlant.IssueUOM = plant.ISSUE_UOM;
            materialPlant.AssemblyScrap = plant.ASSEMBLY_SCRAP;
            materialPlant.ComponentScrap = plant.COMPONENT_SCRAP;
            materialPlant.LeadTimeOffset = plant.LEAD_TIME_OFFSET;
            materialPlant.RelevencyToCosting = plant.RELEVENCY_TO_COSTING;
            materialPlant.BulkMaterial = plant.BULK_MATERIAL;
            materialPlant.ItemCategory = plant.ITEM_CATEGORY;
            materialPlant.IssueLocation = plant.ISSUE_LOCATION;
            materialPlant.DiscontinuationIndicator = plant.DISCONTINUATION_INDICATOR;
            materialPlant.DiscontinuationDate = plant.DISCONTINUATION_DATE;
            materialPlant.OperationalStep = plant.OPERATIONAL_STEP;
            materialPlant.ComponentScrapSync = plant.COMPONENT_SCRAP_SYNC;
            materialPlant.ActualStatus = plant.ACTUAL_STATUS;
            materialPlant.PlannedStatus = plant.PLANNED_STATUS;

            return materialPlant;
        }

        /// <summary>
        /// A minimal ITranslation holder that GetTranslationsFromArguments fills and returns.
        /// </summary>
        private class Translation : RnD.Common.Interfaces.ITranslation
        {
            public decimal LanguageId { get; set; }
            public List<CustomKeyValuePair<string, string>> LocalizedProperties { get; set; }
        }
    }
}
