/*
 * Applies a batch of removals, edits and additions to the component list of one specification info
 * field, then hands the list as loaded and the edited list to the info field component list store.
 * UpdateComponentList runs the steps in a fixed order: remove, then update, then add. Each step
 * works on the same mutable NewComponentList. Removal also drops every descendant found through
 * ParentIdentifier. Additions get their identifiers from the sequence generator, and the final
 * list is reordered so that children follow their parent. The attribute, allergen and conversion
 * helpers are created lazily and kept per instance.
 */
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Common.Enums;
using RnD.Model.BaseTypes;
using RnD.Model.EF;
using System;
using System.Collections.Generic;
using System.Linq;

namespace RALSATO.Common.Operations
{
    public class RndvSpIiCompOperations
    {
        #region Private Methods

        private Utilities _mUtilities;

        private AttributeOperations _attributes;

        private ComponentAllergenOperations _allergens;

        /// <summary>
        /// Each helper property creates its object on first read and reuses it for the life of this
        /// instance.
        /// </summary>
        private Utilities Utilities
        {
            get {
                if (this._mUtilities == null)
                {
                    this._mUtilities = new Utilities();
                }
                return this._mUtilities;
            }
        }
        private AttributeOperations Attributes
        {
            get
            {
                if (this._attributes == null)
                {
                    this._attributes = new AttributeOperations();
                }
                return this._attributes;
            }
        }
        private ComponentAllergenOperations Allergens
        {
            get
            {
                if (this._allergens == null)
                {
                    this._allergens = new ComponentAllergenOperations();
                }
                return this._allergens;
            }
        }


        /// <summary>
        /// Add, update and remove exisiting components
        /// </summary>
        public void UpdateComponentList(
            IEventAwareObjectFactory uow, 
            decimal SP, 
            decimal SP_VERSION, 
            decimal IC, 
            decimal ICNODE, 
            decimal II, 
            decimal IINODE, 
            UpdateCompListArguments arguments)
        {
            // Rejects the call before anything is read if the addressed field is missing or is not
            // a component list field. The argument order here (IC/ICNODE before II/IINODE) differs
            // from the GetComponentListInfoField call below.
            if (!uow.Belmebex.InfoFieldComponentList.IsComponentListInfoField(SP, SP_VERSION, IC, ICNODE, II, IINODE))
            {
                throw new Exception("InfoField doesn't exists or it is not a Component List Infofield");
            }
            var infofield = uow.Belmebex.SpecificationInfoField.GetComponentListInfoField(SP, SP_VERSION, II, IINODE, IC, ICNODE);
            var OldComponentList = uow.Belmebex.InfoFieldComponentList.GetComponentList(SP, SP_VERSION, ICNODE, infofield);
            // Loaded by a second call rather than reusing OldComponentList. Every edit below goes
            // only to NewComponentList, and the first list is passed as the old state at the end.
            var NewComponentList = uow.Belmebex.InfoFieldComponentList.GetComponentList(SP, SP_VERSION, ICNODE, infofield);

            // Removal runs first. An update that names a removed component therefore throws in
            // UpdateComponents, and an addition whose parent was removed fails the parent check.
            if (arguments.ItemsToRemove != null && arguments.ItemsToRemove.Any())
            {
                var componentIdsToRemove = GetComponentIdentifiersToRemove(arguments, NewComponentList);
                NewComponentList.RemoveAll(x => componentIdsToRemove.Any(y => y == x.Identifier));
            }
            if ( arguments.ItemsToUpdate != null && arguments.ItemsToUpdate.Any())
            {
                UpdateComponents(uow, arguments, NewComponentList);
            }
            if (arguments.ItemsToAdd != null && arguments.ItemsToAdd.Any())
            {
                var tableSize = arguments.ItemsToAdd.Count;

                // One identifier is generated per item to add, and AddComponents pairs them with
                // the new components by position.
                var identifiers = uow.SequenceGenerator.GetSequenceList<RndvSpIiComp>(tableSize);
                NewComponentList = AddComponents(uow, arguments, NewComponentList, identifiers);
            }

            var oldCompListDTO = new ComponentListFullDTO();
            var newCompListDTO = new ComponentListFullDTO();
            oldCompListDTO.Components = OldComponentList;
            newCompListDTO.Components = NewComponentList;
            // The store receives the list as loaded and the edited list together.
            uow.Belmebex.InfoFieldComponentList.UpdateComponents(infofield, newCompListDTO, oldCompListDTO);
        }

        /// <summary>
        /// Returns the Identifier of each requested component found in the list, plus all of its
        /// descendants. Requests that name an unknown UNIQUE_ID are skipped without error. If both
        /// a parent and its child are requested, the child's identifier appears twice, which
        /// RemoveAll tolerates.
        /// </summary>
        private List<decimal> GetComponentIdentifiersToRemove(UpdateCompListArguments arguments, List<ComponentFullDTO> components)
        {
            List<decimal> idsList = new List<decimal>();

            foreach (var comp in arguments.ItemsToRemove)
            {
                if (components.Any(x => x.Identifier == comp.UNIQUE_ID))
                {
                    var compToRemove = components.FirstOrDefault(x => x.Identifier == comp.UNIQUE_ID);
                    if (compToRemove != null)
                    {
                        idsList.Add(compToRemove.Identifier);
                        GetChildChildComponentIdsToRemove(comp.UNIQUE_ID, components, idsList);
                    }
                }
            }

            return idsList;
        }

        /// <summary>
        /// Walks depth first: it adds every component whose ParentIdentifier equals the given
        /// identifier, then recurses into each of them, so grandchildren and deeper levels are
        /// collected too.
        /// </summary>
        private void GetChildChildComponentIdsToRemove(decimal identifier, List<ComponentFullDTO> components, List<decimal> idsList)
        {
            var childComps = components.Where(x => x.ParentIdentifier == identifier);

            foreach (var comp in childComps)
            {
                idsList.Add(comp.Identifier);
                GetChildChildComponentIdsToRemove(comp.Identifier, components, idsList);
            }
        }

        /// <summary>
        /// Edits components in place inside the list. A UNIQUE_ID that is not found, including one
        /// removed earlier, throws and stops the whole update.
        /// </summary>
        private void UpdateComponents(IEventAwareObjectFactory uow, UpdateCompListArguments arguments, List<ComponentFullDTO> components)
        {
            foreach (var item in arguments.ItemsToUpdate)
            {
                var newComponentDTO = components.FirstOrDefault(x => x.Identifier == item.UNIQUE_ID);
                if (newComponentDTO == null)
                {
                    throw new Exception(String.Format("Component with identifier {0} does not exist.", item.UNIQUE_ID));
                }

                if (item.Changes != null)
                {
                    foreach (var change in item.Changes)
                    {
                        UpdateComponentProperty(newComponentDTO, change);
                    }
                }
                // Attributes are copied to a List, changed by UpdateAttributes and written back. A
                // null collection becomes an empty list before merging.
                var attributesList = newComponentDTO.Attributes != null ? newComponentDTO.Attributes.ToList() : new List<AttributeDTO>();
                this.Attributes.UpdateAttributes(attributesList, item.Attributes);
                newComponentDTO.Attributes = attributesList;

                var allergenList = newComponentDTO.Allergens != null ? newComponentDTO.Allergens.ToList() : new List<AllergenDTO>();
                Allergens.UpdateAllergens(uow, allergenList, item.Allergens, newComponentDTO);
                newComponentDTO.Allergens = allergenList;
            }
        }

        /// <summary>
        /// Builds the DTOs to add, rejects duplicates, checks parents, assigns identifiers and
        /// appends the new items. It then returns the list rebuilt in parent-then-children order.
        /// </summary>
        private List<ComponentFullDTO> AddComponents(IEventAwareObjectFactory uow, UpdateCompListArguments arguments, List<ComponentFullDTO> newComponents, List<decimal> identifiers)
        {
            var newComps = GetComponentFromArguments(uow, arguments.ItemsToAdd);
            // ExistDuplicatedComponents returns false when a clash exists, so this throws when any
            // new component has the same ID and ParentIdentifier as one already in the list.
            // Clashes among the new items themselves are not checked here.
            if (!ExistDuplicatedComponents(newComps, newComponents))
            {
                throw new Exception("Component has been already added to this level");
            }

            for (int i = 0; i < identifiers.Count; i++)
            {
                // The parent check runs before AddRange, so the parent must already be in the
                // list; a new component cannot hang under another one added in the same call.
                // identifiers and newComps both hold one entry per ItemsToAdd item.
                VerifyParentComponent(newComponents, newComps[i].ParentIdentifier);
                newComps[i].Identifier = identifiers[i];
            }

            newComponents.AddRange(newComps);

            var result = new List<ComponentFullDTO>();
            BuildNewComponentList(result, newComponents, newComponents);
            return result;
        }


        /// <summary>
        /// Appends each component followed straight away by its descendants, depth first. Example:
        /// [A, B, C with parent A] gives A, C, B. When the loop reaches C again it is skipped,
        /// because an entry with the same ID and ParentIdentifier is already in result. Items whose
        /// parent is absent are still added by the top-level loop.
        /// </summary>
        private void BuildNewComponentList(List<ComponentFullDTO> result, List<ComponentFullDTO> newComponents, List<ComponentFullDTO> originalList)
        {
            for (int i = 0; i < newComponents.Count; i++)
            {
                if (!result.Any(x => x.ID == newComponents[i].ID && x.ParentIdentifier == newComponents[i].ParentIdentifier))
                {
                    result.Add(newComponents[i]);
                }

                var childComps = originalList.Where(x => x.ParentIdentifier == newComponents[i].Identifier);
                BuildNewComponentList(result, childComps.ToList(), originalList);
            }
        }

        private void VerifyParentComponent(List<ComponentFullDTO> components, decimal? parentIdentifier)
        {
            // A null parent means a top-level component, which needs no check.
            if (parentIdentifier != null)
            {
                if (components.FirstOrDefault(x => x.Identifier == parentIdentifier) == null)
                {
                    throw new Exception(String.Format("Parent component with identifier {0} does not exist", parentIdentifier));
                }
            }
        }

        /// <summary>
        /// Turns each add request into a full component DTO loaded by CP and CP_VERSION, then
        /// overlays the request's own values.
        /// </summary>
        private List<ComponentFullDTO> GetComponentFromArguments(IEventAwareObjectFactory uow, List<ComponentAddArguments> components)
        {

            var result = new List<ComponentFullDTO>();
            foreach (var item in components)
            {
                var component = uow.Belmebex.Component.GetFull(item.CP, item.CP_VERSION);

                // Any value other than NullableBool.Yes, including an unset one, blocks the
                // addition.
                if (component.Active != NullableBool.Yes)
                {
                    throw new Exception($"Component {component.ShortDescription} can't be added because it is not active.");
                }

                // Group and function are optional. When given, both the ID and the display name
                // are taken from the looked-up record.
                if (item.GROUP_ID != null)
                {
                    var group = uow.Belmebex.Group.GetFull(item.GROUP_ID.Value);
                    component.GroupID = group.ID;
                    component.GroupName = group.Description;
                }

                if (item.FUNCTION_ID != null)
                {
                    var function = uow.Belmebex.Function.GetFull(item.FUNCTION_ID.Value);
                    component.FunctionID = function.ID;
                    component.FunctionName = function.Description;
                }

                component.Format = item.FORMAT;
                component.ID = item.CP;
                component.ObjectVersion = item.CP_VERSION;
                component.Quantity = item.QUANTITY;
                component.ParentIdentifier = item.PARENT_IDENTIFIER;
                // The decimal flag is passed to the converter in its string form, and a missing
                // flag defaults to No.
                component.ShowPercent = item.SHOWPERCENT.HasValue ? Utilities.ToNullableBoolFromDecimal(item.SHOWPERCENT.ToString()) : NullableBool.No;
                component.RelativeChildQuantities = item.RELATIVE_CHILD_QUANTITIES.HasValue ? Utilities.ToNullableBoolFromDecimal(item.RELATIVE_CHILD_QUANTITIES.ToString()) : NullableBool.No;            
                var attributesList = component.Attributes != null ? component.Attributes.ToList() : new List<AttributeDTO>();
                this.Attributes.UpdateAttributes(attributesList, item.Attributes);
                component.Attributes = attributesList;

                var allergenList = component.Allergens != null ? component.Allergens.ToList() : new List<AllergenDTO>();
                // New components go through AddAllergen, while edits in UpdateComponents use
                // UpdateAllergens.
                Allergens.AddAllergen(uow, allergenList, item.Allergens, component);
                component.Allergens = allergenList;

                result.Add(component);
            }

            return result;
        }

        /// <summary>
        /// Maps a change's PropertyName to one DTO field by comparing it with property names taken
        /// from ComponentProperties. An unknown name throws.
        /// </summary>
        private void UpdateComponentProperty(ComponentFullDTO newComponentDTO, UpdatePropertyArgument change)
        {
            var propName = change.PropertyName;
            if (propName == RnD.Common.Utils.GetPropertyName((ComponentProperties x) => x.FORMAT))
            {
                newComponentDTO.Format = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propName == RnD.Common.Utils.GetPropertyName((ComponentProperties x) => x.QUANTITY))
            {
                newComponentDTO.Quantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propName == RnD.Common.Utils.GetPropertyName((ComponentProperties x) => x.GROUP_ID))
            {
                newComponentDTO.GroupID = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propName == RnD.Common.Utils.GetPropertyName((ComponentProperties x) => x.FUNCTION_ID))
            {
                newComponentDTO.FunctionID = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propName == RnD.Common.Utils.GetPropertyName((ComponentProperties x) => x.SHOWPERCENT))
            {
                newComponentDTO.ShowPercent = Utilities.ToNullableBoolFromDecimal(change.NewPropertyValue);
            }
            else if (propName == RnD.Common.Utils.GetPropertyName((ComponentProperties x) => x.RELATIVE_CHILD_QUANTITIES))
            {
                newComponentDTO.RelativeChildQuantities = Utilities.ToNullableBoolFromDecimal(change.NewPropertyValue);
            }
            else
            {
                throw new Exception(string.Format("Property {0} does not exists.", propName));
            }
        }

        /// <summary>
        /// Despite the name, returns true when there is no clash. It returns false when any
        /// component in newComponents shares both ID and ParentIdentifier with one in components.
        /// </summary>
        private bool ExistDuplicatedComponents(List<ComponentFullDTO> components, List<ComponentFullDTO> newComponents)
        {
            if (newComponents.Any(x => components.Any(y => y.ID == x.ID && y.ParentIdentifier == x.ParentIdentifier)))
            {
                return false;
            }

            return true;
        }
        #endregion
    }
}
