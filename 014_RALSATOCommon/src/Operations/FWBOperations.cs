/*
 * Creates and edits the formula workbench of a request through the unit-of-work factory `uow`.
 * InitFormulation builds the first root material. If the specification has no BOM info fields, the
 * root is a single material; otherwise it comes from a BOM explosion. It then sets a BOM header
 * bound to a plant location. UpdateFWBMaterials edits an existing tree by applying removals, then
 * property changes, then additions, in that order. Both public methods fetch the request twice,
 * edit one copy and hand both to UpdateRequest, which receives the edited copy and an untouched
 * original. Plant entries in the request's location list are kept in step with the header's
 * location.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using RnD.Common;
using System.Linq;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.BusinessLayer.Interfaces.Model;
using RALSATO.Common.Models;


namespace RALSATO.Common.Operations
{
    // RnD.Common.Enums inside the namespace: its EnumExtensions operators, which rewrite enum comparisons, are preferred to System.Linq's.
    using RnD.Common.Enums;
    /// <summary>
    /// Stateless apart from the lazily created Utilities helper, so one instance can serve several
    /// calls in sequence.
    /// </summary>
    public class FWBOperations : EntityOperations
    {
        /// <summary>
        /// Location type ID that UpdateFormulationLocations and GetLocationsWithoutPlant match on
        /// to find, add or drop the plant entry in a request's location list.
        /// </summary>
        private const decimal DefaultPlantLocationType = 1000000;

        private Utilities _mUtilities;
        /// <summary>
        /// Created on first access and reused for the rest of this instance's life.
        /// </summary>
        private Utilities Utilities { get
            {
                if (_mUtilities == null)
                {
                    _mUtilities = new Utilities();
                }

                return _mUtilities;
            }
        }

        /// <summary>
        /// Requires a workbench with no material yet and an existing specification. Otherwise it
        /// throws before anything is written. Nothing is saved until the final UpdateRequest, so
        /// any exception along the way leaves the stored request unchanged.
        /// </summary>
        public void InitFormulation(IEventAwareObjectFactory uow, decimal RQ, FWBInitializationArgument arguments)
        {
            // The first fetch is never edited and serves as the original passed to UpdateRequest.
            // The second fetch receives all changes.
            RequestFullDTO dtoOriginal = uow.Request.GetFull(RQ);
            RequestFullDTO dtoModified = uow.Request.GetFull(RQ);

            RnD.BusinessLayer.Interfaces.FWB.Model.FormulaWorkbenchDTO formulation = uow.FWB.FormulaWorkbench.GetFull(RQ);
            RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO spec = uow.Belmebex.Specification.GetFull(arguments.SP, arguments.SP_VERSION, false);

            // Must run before spec.SpecificationValue is read below, because this is where a null
            // specification is rejected.
            ValidateInputForInitialization(dtoModified, formulation, spec);

            dtoModified.FormulaWorkbench = formulation;

            IQueryable<BillOfMaterialFullDTO> specInfoFields = uow.Belmebex.Specification
                .GetSpecificationInfoFieldsOfTypeBoMLazy(spec.SpecificationValue, arguments.SP_VERSION);

            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO formulationMaterial;
            // Built before the branch, so even the plain single-material path needs a valid plant
            // location in the arguments. InitializeFmBomHeader throws if there is none.
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO formulationBomHeader = InitializeFmBomHeader(uow, RQ, arguments);

            // Any() runs the query. When there are no BOM info fields, the root is one material
            // taken from the specification itself, and the header records alternative 0 and usage
            // 0.
            if (specInfoFields == null || !specInfoFields.Any())
            {
                RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO materialToLoad = InitFormulationMaterial(RQ, spec);
                formulationMaterial = uow.FWB.FormulationMaterials.LoadDataForFormulationMaterial(dtoModified, materialToLoad);

                formulationBomHeader.Alternative = 0;
                formulationBomHeader.BomUsage = 0;
            }
            else
            {

                // Throws unless the location is a plant and one info field matches that plant
                // together with the requested alternative and BOM usage. This keeps the explosion
                // below from running with parameters that match no BOM.
                ValidateBomInfoFieldFromInput(uow, arguments, specInfoFields);

                BillOfMaterialExplosionParametersDTO parameters = this.getExplosionParametersFromArguments(uow, arguments);

                formulationMaterial = uow.FWB.FormulationMaterials.BuildFormulation(dtoModified,
                    parameters);

                formulationBomHeader.BomUsage = arguments.BOM_USAGE;
                formulationBomHeader.Alternative = arguments.ALTERNATIVE;
            }

            // Reloads the request's location list and makes sure its plant entry carries the
            // header's location.
            dtoModified.LocationTypes = GetUpdatedLocations(uow, RQ, formulationBomHeader.Location);

            dtoModified.FormulaWorkbench.FormulationBomHeader = formulationBomHeader;
            dtoModified.FormulaWorkbench.FormulationMaterial = formulationMaterial;


            uow.Request.UpdateRequest(dtoModified, dtoOriginal);
        }

        /// <summary>
        /// Order matters. Removing the root first makes material null, which lets an addition in
        /// the same call install a new root. An update aimed at the removed tree then finds nothing
        /// and throws.
        /// </summary>
        public void UpdateFWBMaterials(IEventAwareObjectFactory uow, decimal RQ, UpdateFWBMaterialsArgument arguments)
        {
            RequestFullDTO dtoOriginal = uow.Request.GetFull(RQ);
            RequestFullDTO dtoModified = uow.Request.GetFull(RQ);

            // Only the explicit False value is rejected here; any other value passes this check.
            if (dtoModified.HasFormulaWorkbench == NullableBool.False)
            {
                throw new Exception($"Request with id {RQ} has no formula workbench.");
            }

            // This list may be filtered after a root removal and is extended in place when
            // AddMaterials installs a new root. The final list is saved as the request's
            // locations.
            List<LocationTypeDTO> locations = uow.LocationLink.GetRequestLocations(RQ);
            // Fetched twice. The first copy is attached to the original request at the end so
            // UpdateRequest sees the tree as it was before the edits.
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulaWorkbenchDTO formulationOriginal = uow.FWB.FormulaWorkbench.GetFull(RQ);
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulaWorkbenchDTO formulation = uow.FWB.FormulaWorkbench.GetFull(RQ);
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material = formulation.FormulationMaterial;

           dtoModified.FormulaWorkbench = formulation;

            if (arguments.ItemsToRemove != null && arguments.ItemsToRemove.Any())
            {
                material = this.RemoveMaterials(uow, arguments.ItemsToRemove.ToList(), dtoModified, material);

                // Only drops plant entries when the removal returned null, meaning the root itself
                // was removed.
                locations = GetLocationsWithoutPlant(material,locations);
            }

            if (arguments.ItemsToUpdate != null && arguments.ItemsToUpdate.Any())
            {
                this.UpdateFWBMaterials(arguments.ItemsToUpdate, material);
            }

            if (arguments.ItemsToAdd != null && arguments.ItemsToAdd.Any())
            {
                material = this.AddMaterials(uow, arguments.ItemsToAdd, material, dtoModified, locations);
            }

            // dtoModified.FormulaWorkbench is the same object as formulation (assigned above), so
            // the next two lines set the same property. The original request instead gets the
            // unedited workbench.
            dtoOriginal.FormulaWorkbench = formulationOriginal;
            dtoModified.FormulaWorkbench.FormulationMaterial = material;
            formulation.FormulationMaterial = material;

            dtoModified.LocationTypes = locations;

            uow.Request.UpdateRequest(dtoModified, dtoOriginal);
        }

        /// <summary>
        /// Leaves the list alone if a plant entry already has Value equal to LO.ToString().
        /// Otherwise it rewrites the first plant entry, or fetches the plant location type and
        /// appends it. For example, with an entry {plant ID, "5"} and LO 7, the value becomes "7";
        /// with an empty list, one entry with "7" is added. The list is changed in place and the
        /// same instance is returned. The comparison is by string, so decimal ToString keeping
        /// scale means 7.0 gives "7.0".
        /// </summary>
        private List<LocationTypeDTO> UpdateFormulationLocations(IEventAwareObjectFactory uow, List<LocationTypeDTO> locations, decimal LO)
        {
            if (locations.FirstOrDefault(x => x.ID == FWBOperations.DefaultPlantLocationType && x.Value == LO.ToString()) == null)
            {
                LocationTypeDTO location = locations.FirstOrDefault(x => x.ID == FWBOperations.DefaultPlantLocationType);
                if (location == null)
                {
                    location = uow.LocationType.GetFull(FWBOperations.DefaultPlantLocationType);
                    location.Value = LO.ToString();
                    locations.Add(location);
                }
                else
                {
                    location.Value = LO.ToString();
                }
            }

            return locations;
        }

        private List<LocationTypeDTO> GetUpdatedLocations(IEventAwareObjectFactory uow, decimal RQ, decimal LO)
        {
            List<LocationTypeDTO> locations = uow.LocationLink.GetRequestLocations(RQ);
            return UpdateFormulationLocations(uow, locations, LO);
        }

        /// <summary>
        /// Returns the incoming list instance unchanged unless material is null and the list is
        /// non-empty. In that case it returns a new list without any entry whose ID is the plant
        /// type.
        /// </summary>
        private List<LocationTypeDTO> GetLocationsWithoutPlant(RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material, List<LocationTypeDTO> locations)
        {
            List<LocationTypeDTO> NoPlantLocations = locations;

            if (material == null && locations != null && locations.Count > 0)
            {
                IEnumerable<LocationTypeDTO> l = from x in locations select x;
                NoPlantLocations = l.Where(y => y.ID != FWBOperations.DefaultPlantLocationType).ToList();

            }

            return NoPlantLocations;
        }

        /// <summary>
        /// Handles each argument in order against a growing tree. The material is either unknown
        /// (loaded from the argument's own data), a specification with BOM info fields (exploded),
        /// or a specification without them (created as a single material). Within one call, the
        /// first argument that finds no root becomes the root. Later arguments then see it through
        /// material.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO AddMaterials(IEventAwareObjectFactory uow, List<AddFWBMaterialArgument> arguments,
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material, RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request, List<LocationTypeDTO> locations)
        {

            // One header is shared by every argument. BuildFormulation fills its alternative and
            // usage while there is no root, and SetRootFormulationMaterial then copies them into
            // the request's header.
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO fmBomHeader = InitFmBomHeader(material);

            foreach (AddFWBMaterialArgument arg in arguments)
            {
                RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationKeysDTO spec = uow.Belmebex.Specification.GetSpecification(arg.MA_VALUE);
                RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO parent = getFWBMaterialByUniqueId(material, arg.ParentUniqueId);
                // The location is fetched here but only checked when this argument becomes the
                // root, inside SetRootFormulationMaterial.
                LocationFullDTO locationToAdd = uow.Location.GetFull(arg.LocationShortDesc);

                // A positive ParentUniqueId must exist in the tree. A non-positive one is only
                // allowed while there is no root yet.
                ValidateParent(arg.ParentUniqueId, parent, material);

                if (spec == null)
                {
                    RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO materialToLoad = this.InitFormulationMaterial(request.ID.Value, arg);
                    RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO newMaterial = uow.FWB.FormulationMaterials.LoadDataForFormulationMaterial(request, materialToLoad, arg.ParentUniqueId);
                    // SetRootFormulationMaterial installs newMaterial only when material is null;
                    // otherwise material is returned as is.
                    material = this.SetRootFormulationMaterial(uow, request, material, newMaterial, arg, locations, locationToAdd, fmBomHeader);
                }
                else
                {
                    RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO fullSpec = uow.Belmebex.Specification.GetFull(spec.ID.Value, spec.Version.Value, false);
                    IQueryable<BillOfMaterialFullDTO> specInfoFields = uow.Belmebex.Specification.GetSpecificationInfoFieldsOfTypeBoMLazy(fullSpec.SpecificationValue,
                        fullSpec.Version.Value);

                    // ToList() runs the whole query just to count the rows.
                    if (specInfoFields != null && specInfoFields.ToList().Count > 0)
                    {
                        //do bom explosion for this spec 
                        RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO newMaterial = BuildFormulation(uow, arg, request, material, specInfoFields, fmBomHeader);
                        // After an explosion, the plant comes from the request's BOM header, which
                        // BuildFormulation's caller chain may have just set, rather than from
                        // arg.LocationShortDesc.
                        locationToAdd = uow.Location.GetFull(request.FormulaWorkbench.FormulationBomHeader.Location);
                        material = SetRootFormulationMaterial(uow, request, material, newMaterial, arg, locations, locationToAdd, fmBomHeader);
                    }
                    else
                    {
                        //create material
                        RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO newMaterial =
                            uow.FWB.FormulationMaterials.CreateMaterial(request.ID.Value, fullSpec.ID.Value, fullSpec.Version.Value, null);

                        // Materials created from a specification default to grams when no unit
                        // came back.
                        newMaterial.Unit = string.IsNullOrEmpty(newMaterial.Unit) ? "g" : newMaterial.Unit;

                        if (material == null)
                        {
                            material = SetRootFormulationMaterial(uow, request, material, newMaterial, arg, locations, locationToAdd, fmBomHeader);
                        }
                        else
                        {
                            material = AddMaterial(uow, request, material, newMaterial, parent, arg);
                        }
                    }
                }
            }

            return material;
        }

        /// <summary>
        /// Uses the usage and location of the request's current BOM header to choose an info field,
        /// falling back to 0 for both when no header exists. It then explodes the chosen field.
        /// When the tree is still empty, it records the field's alternative and usage in
        /// fmBomHeader so they reach the request header once the result becomes the root.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO BuildFormulation(IEventAwareObjectFactory uow, AddFWBMaterialArgument arg,
                        RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request,
                        RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material,
                        IQueryable<BillOfMaterialFullDTO> specInfoFields,
                        RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO fmBomHeader
                        )
        {
            decimal bomUsage = default(decimal);
            decimal location = default(decimal);

            if (request.FormulaWorkbench != null && request.FormulaWorkbench.FormulationBomHeader != null)
            {
                bomUsage = request.FormulaWorkbench.FormulationBomHeader.BomUsage;
                location = request.FormulaWorkbench.FormulationBomHeader.Location;
            }

            RnD.BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO bomInfoFieldForAdd = this.GetBomInfoFieldForAdd(uow, specInfoFields, arg, bomUsage, location);
            BillOfMaterialExplosionParametersDTO parameters = this.getExplosionParametersForAddMaterial(uow, bomInfoFieldForAdd);

            if (material == null)
            {
                fmBomHeader.Alternative = parameters.Alternative.Value;
                fmBomHeader.BomUsage = parameters.BomUsage.Value;
            }

            return uow.FWB.FormulationMaterials.BuildFormulation(request, parameters, arg.ParentUniqueId);
        }

        /// <summary>
        /// Does anything only when there is no root. It then checks that locationToAdd is a plant,
        /// adds or updates the plant entry in locations, and writes the shared header values plus
        /// the plant ID into the request's header. The locations list is changed in place, so the
        /// caller's list reflects the update.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO SetRootFormulationMaterial(IEventAwareObjectFactory uow, 
            RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request, 
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material,
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO newMaterial, AddFWBMaterialArgument arg,
            List<LocationTypeDTO> locations, LocationFullDTO locationToAdd, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO fmBomHeader)
        {
            if (material == null)
            {
                ValidatePlantLocation(uow, locationToAdd, arg.LocationShortDesc);

                locations = UpdateFormulationLocations(uow, locations, locationToAdd.ID);
                UpdateFormulationBomHeader(request, fmBomHeader, locationToAdd.ID);
                material = newMaterial;
            }

            return material;
        }

        /// <summary>
        /// The tree is changed inside the factory's AddMaterial, under parent and within the
        /// request's FormulationList layout if there is one. The root reference itself is returned
        /// unchanged.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO AddMaterial(IEventAwareObjectFactory uow,
            RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request, 
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material, 
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO newMaterial, 
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO parent, AddFWBMaterialArgument arg)
        {
            ValidateParent(arg.ParentUniqueId, parent, material);

            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationLayoutDTO layoutDTO = request.FormulaWorkbench.FormulationGridLayouts
                .FirstOrDefault(x => x.LayoutType == LayoutType.FormulationList);

            uow.FWB.FormulationMaterials.AddMaterial(request, layoutDTO, parent, newMaterial, -1, true);

            return material;
        }

        /// <summary>
        /// Does nothing when the request has no workbench or no BOM header.
        /// </summary>
        private void UpdateFormulationBomHeader(RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO fmBomHeader, decimal LO)
        {
            if (request.FormulaWorkbench != null && request.FormulaWorkbench.FormulationBomHeader != null)
            {
                request.FormulaWorkbench.FormulationBomHeader.Alternative = fmBomHeader.Alternative;
                request.FormulaWorkbench.FormulationBomHeader.BomUsage = fmBomHeader.BomUsage;
                request.FormulaWorkbench.FormulationBomHeader.Location = LO;
            }
        }

        /// <summary>
        /// A lone info field is used regardless of usage or location. Otherwise the lowest
        /// Alternative matching the header's usage and location wins. For example, with fields (alt
        /// 2, usage 1, loc 5) and (alt 1, usage 1, loc 5) and a header of usage 1, loc 5, alt 1 is
        /// chosen. Failing that, the argument must give a plant, alternative and usage that match a
        /// field exactly, or this throws.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO GetBomInfoFieldForAdd(IEventAwareObjectFactory uow, IQueryable<BillOfMaterialFullDTO> specInfoFields, AddFWBMaterialArgument arg, decimal bomUsage, decimal location)
        {
            BillOfMaterialFullDTO bomInfoFieldForAdd = new BillOfMaterialFullDTO();

            // If the single row is null, the method falls through to the filtered search below.
            if (specInfoFields.ToList().Count == 1 && specInfoFields.FirstOrDefault() != null)
            {
                bomInfoFieldForAdd = specInfoFields.FirstOrDefault();
            }
            else
            {
                bomInfoFieldForAdd = specInfoFields.OrderBy(x => x.Alternative)
                     .FirstOrDefault(x => x.BomUsage == bomUsage && x.Location == location);

                if (bomInfoFieldForAdd == null)
                {
                    // The argument's own BOM values are only required on this fallback path.
                    this.ValidateBomArgumentForAdd(arg);

                    LocationFullDTO plant = uow.Location.GetFull(arg.LocationShortDesc);

                    this.ValidatePlantLocation(uow, plant, arg.LocationShortDesc);

                    bomInfoFieldForAdd = specInfoFields.FirstOrDefault(x => x.Alternative == arg.Alternative
                       && x.BomUsage == arg.BomUsage && x.Location == plant.ID);

                    if (bomInfoFieldForAdd == null)
                    {
                        throw new Exception(string.Format("Bom infofield with with the given Alternative, Plant and Bom Usage was not found on specification {0}",
                                          arg.LocationShortDesc,
                        arg.Alternative, arg.BomUsage));
                    }
                }
            }

            return bomInfoFieldForAdd;
        }

        /// <summary>
        /// If any item names the root, it returns null at once and ignores the remaining items,
        /// though items handled earlier were already removed. An id missing from the tree throws
        /// mid-loop. Earlier removals stay applied in memory but are not saved, since UpdateRequest
        /// is never reached.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO RemoveMaterials(IEventAwareObjectFactory uow,
            List<FWBMaterialIdentifier> itemsToRemove, RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material)
        {
            foreach (FWBMaterialIdentifier item in itemsToRemove)
            {
                if (item.UNIQUE_ID == material.MaterialUniqueID)
                {
                    return null;
                }

                RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO mat = getFWBMaterialByUniqueId(material, item.UNIQUE_ID);

                if (mat == null)
                {
                    throw new Exception($"Material with unique id {item.UNIQUE_ID} can't be removed, because it does not exist.");
                }

                // Removal is delegated with the found node's parent, so the factory detaches it
                // from that parent.
                uow.FWB.FormulationMaterials.RemoveMaterial(request, mat.Parent, mat);
            }

            return material;
        }

        /// <summary>
        /// Each item must name an existing node in the tree or the whole call throws. Items with
        /// null Changes are skipped, and each change is applied in the order given.
        /// </summary>
        private void UpdateFWBMaterials(List<UpdateFWBMaterialArgument> arguments,
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material)
        {

            foreach (UpdateFWBMaterialArgument item in arguments)
            {
                RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO mat = getFWBMaterialByUniqueId(material, item.UNIQUE_ID);

                if (mat == null)
                {
                    throw new Exception(string.Format("Formulation material with unique id {0} does not exist.", item.UNIQUE_ID));
                }

                if (item.Changes != null)
                {
                    foreach (UpdatePropertyArgument change in item.Changes)
                    {
                        this.UpdateFWBMaterialProperty(mat, change);
                    }
                }
            }

        }

        /// <summary>
        /// Matches the property name by exact, case-sensitive string comparison against the names
        /// produced for the Description, Quantity and Unit members. Any other name throws.
        /// Description and Unit take whatever getStringValue returns, while Quantity keeps its old
        /// value when getDoubleValue yields null.
        /// </summary>
        private void UpdateFWBMaterialProperty(RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO fwbMaterialDTO, UpdatePropertyArgument change)
        {
            string property = change.PropertyName;

            if (property == RnD.Common.Utils.GetPropertyName<FWBMaterialProperties, string>(x => x.Description))
            {
                fwbMaterialDTO.Description = this.Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (property == RnD.Common.Utils.GetPropertyName<FWBMaterialProperties, decimal?>(x => x.Quantity))
            {
                double? quantity = this.Utilities.getDoubleValue(change.NewPropertyValue);
                fwbMaterialDTO.Quantity = quantity == null ? fwbMaterialDTO.Quantity : quantity.Value;
            }
            else if (property == RnD.Common.Utils.GetPropertyName<FWBMaterialProperties, string>(x => x.Unit))
            {
                fwbMaterialDTO.Unit = this.Utilities.getStringValue(change.NewPropertyValue);
            }

            else
            {
                throw new Exception($"Property {property} does not exists.");
            }
        }

        /// <summary>
        /// Depth-first, pre-order search that returns the first node whose MaterialUniqueID
        /// matches. A null starting node, or no match anywhere, gives null.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO getFWBMaterialByUniqueId(RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material, decimal uniqueId)
        {
            if (material == null)
            {
                return null;
            }
            if (material.MaterialUniqueID == uniqueId)
            {
                return material;
            }

            foreach (RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO child in material.Children)
            {
                RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO m = getFWBMaterialByUniqueId(child, uniqueId);

                if (m != null)
                {
                    return m;
                }
            }

            return null;
        }

        /// <summary>
        /// The location was already checked as a plant by the earlier validation in
        /// InitFormulation. An EXPLOSION_DATE equal to default(DateTime) is treated as unset and
        /// replaced by the current time.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO getExplosionParametersFromArguments(IEventAwareObjectFactory uow, FWBInitializationArgument arguments)
        {
            RnD.BusinessLayer.Interfaces.Model.LocationFullDTO location = uow.Location.GetFull(arguments.LOCATION_SHORT_DESCRIPTION);
            DateTime dt = new DateTime();

            BillOfMaterialExplosionParametersDTO parameters = new BillOfMaterialExplosionParametersDTO
            {
                Alternative = arguments.ALTERNATIVE,
                BomUsage = arguments.BOM_USAGE,
                SP = arguments.SP,
                Location = location.ID,
                SP_Version = arguments.SP_VERSION,
                ExplosionDate = arguments.EXPLOSION_DATE == dt ? (DateTimeOffset)System.DateTime.Now : (DateTimeOffset)arguments.EXPLOSION_DATE
            };

            return parameters;
        }

        /// <summary>
        /// Copies the chosen info field's keys and always explodes as of the current time.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO getExplosionParametersForAddMaterial(IEventAwareObjectFactory uow, BillOfMaterialFullDTO bom)
        {
            BillOfMaterialExplosionParametersDTO parameters = new BillOfMaterialExplosionParametersDTO
            {
                Alternative = bom.Alternative,
                BomUsage = bom.BomUsage,
                SP = bom.SP,
                Location = bom.Location,
                SP_Version = bom.SP_Version,
                ExplosionDate = (DateTimeOffset)System.DateTime.Now
            };

            return parameters;
        }

        /// <summary>
        /// A positive parentUniqueId must resolve to a node. Zero or a negative value asks for a
        /// root, which fails if one exists. For example, parentUniqueId 0 with an existing root
        /// throws "A root material already exists."
        /// </summary>
        private void ValidateParent(decimal parentUniqueId, RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO parent,
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material)
        {
            if (parentUniqueId > 0 && parent == null)
            {
                throw new Exception($"Formulation Material with unique id {parentUniqueId} does not exist.");
            }

            if (parentUniqueId <= 0 && material != null)
            {
                throw new Exception("A root material already exists.");
            }
        }

        /// <summary>
        /// Checks run in order: a workbench flag of False, then an existing root material, then a
        /// missing specification. The first failure throws.
        /// </summary>
        private void ValidateInputForInitialization(RnD.BusinessLayer.Interfaces.Model.RequestFullDTO request,
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulaWorkbenchDTO formulation,
            RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO specification)
        {
            if (request.HasFormulaWorkbench == NullableBool.False)
            {
                throw new Exception(string.Format("Request with id {0} has no formula workbench.", request.ID.Value));
            }

            if (formulation.FormulationMaterial != null)
            {
                throw new Exception(string.Format("Request with id {0} has a formula already.", request.ID.Value));
            }

            if (specification == null)
            {
                throw new Exception("Specification can not be found.");
            }
        }

        /// <summary>
        /// The null check must come first because the type check dereferences location. The plant
        /// type ID is asked of the factory on every call.
        /// </summary>
        private void ValidatePlantLocation(IEventAwareObjectFactory uow,
                        RnD.BusinessLayer.Interfaces.Model.LocationFullDTO location, string ShortDescription)
        {
            if (location == null)
            {
                throw new Exception($"Location with ShortDescription {ShortDescription} does not exist");
            }

            if (location.LocationType != uow.FWB.FormulationMaterials.GetPlantLocationTypeID())
            {
                throw new Exception($"Location with ShortDescription {ShortDescription} is not a Plant type location.");
            }
        }

        /// <summary>
        /// All three values are needed together to pick an info field exactly when the header-based
        /// match fails.
        /// </summary>
        private void ValidateBomArgumentForAdd(AddFWBMaterialArgument argument)
        {
            if (string.IsNullOrEmpty(argument.LocationShortDesc) || !argument.BomUsage.HasValue || !argument.Alternative.HasValue)
            {
                throw new Exception("Missing argument: Alternative, BomUsage or Location.");
            }
        }

        /// <summary>
        /// Looks up the location by short description, requires it to be a plant, and then requires
        /// an info field with exactly that plant, alternative and BOM usage.
        /// </summary>
        private void ValidateBomInfoFieldFromInput(IEventAwareObjectFactory uow, FWBInitializationArgument arguments,
                            IQueryable<BillOfMaterialFullDTO> specInfoFields)
        {
            LocationFullDTO location = uow.Location.GetFull(arguments.LOCATION_SHORT_DESCRIPTION);
            this.ValidatePlantLocation(uow, location, arguments.LOCATION_SHORT_DESCRIPTION);

            if (specInfoFields.FirstOrDefault(x => x.Location == location.ID
                                     && x.Alternative == arguments.ALTERNATIVE && x.BomUsage == arguments.BOM_USAGE) == null)
            {
                throw new Exception(string.Format("Bom infofield with with the given Alternative, Plant and Bom Usage was not found on specification {0}",
                    arguments.SP));
            }
        }

        /// <summary>
        /// Root defaults are quantity 100 in grams, with order, level and parent id all 0. Identity
        /// and description are taken from the specification.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO InitFormulationMaterial(decimal RQ, RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO spec)
        {
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO FormulationMaterial = new RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO();

            FormulationMaterial.Request = RQ;
            FormulationMaterial.Specification = spec.ID.Value;
            FormulationMaterial.SpecificationVersion = spec.Version.Value;
            FormulationMaterial.Description = spec.Description;
            FormulationMaterial.MaterialValue = spec.SpecificationValue;
            FormulationMaterial.Quantity = 100.0;
            FormulationMaterial.Unit = "g";
            FormulationMaterial.Order = 0;
            FormulationMaterial.ParentUniqueId = 0;
            FormulationMaterial.Level = 0;
            
            return FormulationMaterial;
        }

        /// <summary>
        /// Used when no specification exists for the material value, so specification and version
        /// are 0. A missing quantity, or one getDoubleValue cannot read back after ToString, falls
        /// back to 100. The parent is not set here; it is passed separately to
        /// LoadDataForFormulationMaterial.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO InitFormulationMaterial(decimal RQ, AddFWBMaterialArgument arg)
        {
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO FormulationMaterial = new RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO();

            FormulationMaterial.Description = arg.Description;
            FormulationMaterial.MaterialValue = arg.MA_VALUE;
            FormulationMaterial.Specification = 0;
            FormulationMaterial.SpecificationVersion = 0;
            FormulationMaterial.Request = RQ;
            FormulationMaterial.Unit = string.IsNullOrEmpty(arg.Unit) ? "g" : arg.Unit;

            double? quantity = !arg.Quantity.HasValue ? 100.0 : this.Utilities.getDoubleValue(arg.Quantity.Value.ToString());
            FormulationMaterial.Quantity = quantity == null ? 100.0 : quantity.Value;

            return FormulationMaterial;
        }

        /// <summary>
        /// Throws before any header is returned if the short description is not a known plant
        /// location.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO InitializeFmBomHeader(IEventAwareObjectFactory uow, decimal RQ, FWBInitializationArgument arguments)
        {
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO FormulationBomHeader = new RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO();
            FormulationBomHeader.Request = RQ;

            LocationFullDTO location = uow.Location.GetFull(arguments.LOCATION_SHORT_DESCRIPTION);
            ValidatePlantLocation(uow, location, arguments.LOCATION_SHORT_DESCRIPTION);

            FormulationBomHeader.Location = location.ID;

            return FormulationBomHeader;
        }

        /// <summary>
        /// Sets alternative and usage to 0 only for an empty tree; otherwise it leaves the new
        /// header's values unset. No location is set here, because SetRootFormulationMaterial
        /// supplies the plant ID separately.
        /// </summary>
        private RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO InitFmBomHeader(RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO material)
        {
            RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO header = new RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO();

            if (material == null)
            {
                header.Alternative = 0;
                header.BomUsage = 0;
            }

            return header;
        }
    }
}
