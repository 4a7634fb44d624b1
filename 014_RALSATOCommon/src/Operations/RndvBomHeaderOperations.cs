/*
 * Creates, clears and edits a bill of materials held on a specification info field, working on
 * DTOs obtained through the unit of work's BillOfMaterial and SpecificationInfoField services.
 * Each public operation first confirms that the six decimal keys identify a BOM info field. It
 * then builds a baseline object and a working object and passes both to UpdateBillOfMaterial, new
 * state first and baseline second. CreateBom fills header and items from empty templates overlaid
 * with caller input, ClearBom pairs a blank DTO with the stored one, and UpdateBom applies
 * removals, item edits, additions and header changes to a freshly loaded copy. The item helpers
 * are shared by the create and add paths: they turn argument items into child specification keys,
 * keep only valid templates and overlay input values.
 */
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using System;
using System.Collections.Generic;
using System.Linq;

namespace RALSATO.Common.Operations
{
    public class RndvBomHeaderOperations
    {
        /// <summary>
        /// Created on first use by the Utilities property and reused afterwards; supplies the
        /// decimal, string and nullable-bool conversions applied to incoming property values.
        /// </summary>
        private Utilities _mUtilities;
        /// <summary>
        /// Created on first use by the Attributes property; merges attribute arguments into an
        /// item's attribute list.
        /// </summary>
        private AttributeOperations _mAttributes;

        private Utilities Utilities
        {
            get
            {
                if (_mUtilities == null)
                {
                    _mUtilities = new Utilities();
                }
                return _mUtilities;
            }
        }

        private AttributeOperations Attributes
        {
            get
            {
                if (_mAttributes == null)
                {
                    _mAttributes = new AttributeOperations();
                }
                return _mAttributes;
            }
        }


        /// <summary>
        /// Builds a brand-new BOM: header template plus caller values, item templates for each
        /// requested component, then one UpdateBillOfMaterial call against an item-less baseline.
        /// Throws before any write if the info field is not a BOM field or a header already exists.
        /// </summary>
        public void CreateBom(IEventAwareObjectFactory uow, decimal SP, decimal SP_VERSION, decimal IC, decimal ICNODE, decimal II, decimal IINODE, BomArguments bomInput)
        {
            if (!uow.Belmebex.BillOfMaterial.IsBomInfofield(SP, SP_VERSION, IC, ICNODE, II, IINODE))
            {
                throw new Exception("InfoField doesn't exists or it isn't a bom InfoField");
            }

            // Creating is refused when a header exists; callers must use UpdateBom or ClearBom
            // instead.
            if (uow.Belmebex.BillOfMaterial.GetBomHeader(SP, SP_VERSION, IC, ICNODE, II, IINODE) != null)
            {
                throw new Exception("BomHeader can not be created, already exists.");
            }

            // ToFullHeaderDTO builds a new object on each call, so emptyBom and newBom are
            // separate instances; only newBom is edited, leaving emptyBom as the unchanged
            // baseline.
            BillOfMaterialFullDTO emptyBom = ToFullHeaderDTO(uow.Belmebex.BillOfMaterial.GetEmptyHeader (SP, SP_VERSION, IC, ICNODE, II, IINODE, bomInput.LO));
            BillOfMaterialFullDTO newBom = ToFullHeaderDTO(uow.Belmebex.BillOfMaterial.GetEmptyHeader(SP, SP_VERSION, IC, ICNODE, II, IINODE, bomInput.LO));

            // The header is filled from input before item templates are requested, so
            // GetEmptyBomItems receives a header that already carries the caller's location, usage
            // and quantities.
            UpdateBomHeaderWithInput(bomInput, newBom);

            var childSpecList = GetChildSpecList(bomInput);
            var emptyBomItems = uow.Belmebex.BillOfMaterial.GetEmptyBomItems(newBom, childSpecList);

            // Templates not flagged IsValid are dropped without an error, so fewer items than
            // requested can be written.
            var validBomItems = GetValidBomItems(emptyBomItems);

            UpdateBomItemsWithInput(bomInput, validBomItems);

            // The baseline carries an empty item list while newBom carries the valid items, so
            // every item exists only on the new side.
            emptyBom.BomItems = new List<BillOfMaterialItemFullDTO>();
            newBom.BomItems = validBomItems;

            uow.Belmebex.BillOfMaterial.UpdateBillOfMaterial(newBom, emptyBom);
        }

        /// <summary>
        /// Removes the BOM content by comparing a blank DTO with the stored one; does nothing when
        /// no header exists, but still throws for a key that is not a BOM info field.
        /// </summary>
        public void ClearBom(IEventAwareObjectFactory uow, decimal SP, decimal SP_VERSION, decimal IC, decimal ICNODE, decimal II, decimal IINODE)
        {
            if (!uow.Belmebex.BillOfMaterial.IsBomInfofield(SP, SP_VERSION, IC, ICNODE, II, IINODE))
            {
                throw new Exception("InfoField doesn't exists or it isn't a bom InfoField");
            }

            var bomHeader = uow.Belmebex.BillOfMaterial.GetBomHeader(SP, SP_VERSION, IC, ICNODE, II, IINODE);

            if (bomHeader == null)
            {
                return;
            }


            //Retrieve Bom from DB
            var origDTO = uow.Belmebex.BillOfMaterial.GetBomHeader(SP, SP_VERSION, IC, ICNODE, II, IINODE);

            //Ensure not null.
            if (origDTO.BomItems == null)
            {
                // A null item list on the stored BOM is replaced so the baseline handed to
                // UpdateBillOfMaterial always has a list.
                origDTO.BomItems = new List<BillOfMaterialItemFullDTO>();
            }

            //New Bom
            var clearBomDTO = new BillOfMaterialFullDTO();

            // The blank DTO has default header values and no item list, and it is passed as the
            // new state against the stored BOM.
            uow.Belmebex.BillOfMaterial.UpdateBillOfMaterial(clearBomDTO, origDTO);
        }


        /// <summary>
        /// Applies a batch of edits to an existing BOM: the stored BOM is loaded twice, all changes
        /// go to the second copy, and both are written in one call. Any exception from the helpers
        /// aborts before UpdateBillOfMaterial, so a failing batch writes nothing.
        /// </summary>
        public void UpdateBom(IEventAwareObjectFactory uow, decimal SP, decimal SP_VERSION, decimal IC, decimal ICNODE, decimal II, decimal IINODE, UpdateBomArguments arguments)
        {
            if (!uow.Belmebex.BillOfMaterial.IsBomInfofield(SP, SP_VERSION, IC, ICNODE, II, IINODE))
            {
                throw new Exception("InfoField doesn't exists or it isn't a bom InfoField");
            }

            // Updating requires an existing header; CreateBom must run first.
            var origHeader = uow.Belmebex.BillOfMaterial.GetBomHeader(SP, SP_VERSION, IC, ICNODE, II, IINODE);

            if (origHeader == null)
            {
                throw new Exception("Bom Header doesn't exists, needs to be created first");
            }

            // The two loads give the untouched baseline (origBomDTO) and the working copy
            // (newBomDTO).
            var origBomDTO = uow.Belmebex.SpecificationInfoField.GetBillOfMaterial(SP, SP_VERSION, IC, ICNODE, II, IINODE, true);
            var newBomDTO = uow.Belmebex.SpecificationInfoField.GetBillOfMaterial(SP, SP_VERSION, IC, ICNODE, II, IINODE, true);

            if (arguments.ItemsToRemove != null && arguments.ItemsToRemove.Any())
            {
                // Removal matches on item number only; numbers that are not present are ignored.
                // It runs before the other steps, so a removed item can no longer be updated, and
                // its number can be reused by an added item without tripping the duplicate check.
                newBomDTO.BomItems.RemoveAll(x => arguments.ItemsToRemove.Any(y => y.ITEM_NUMBER == x.ItemNumber));
            }

            if (arguments.ItemsToUpdate != null && arguments.ItemsToUpdate.Any())
            {
                UpdateBomItems(arguments, newBomDTO);
            }

            // Unlike the other lists, an empty ItemsToAdd still reaches AddBomItems, which then
            // asks for templates for an empty component list.
            if (arguments.ItemsToAdd != null)
            {
                AddBomItems(uow, arguments, newBomDTO);
            }

            if (arguments.HeaderChanges != null && arguments.HeaderChanges.Any())
            {
                // Header changes run last and act only on header fields, so the order relative to
                // the item steps does not affect them.
                UpdateHeaderProperties(arguments, newBomDTO);
            }

            uow.Belmebex.BillOfMaterial.UpdateBillOfMaterial(newBomDTO, origBomDTO);
        }

        /// <summary>
        /// Fetches and overlays templates for the new items first, because item numbers come from
        /// the input. It then rejects the whole batch if any new number matches an item still in
        /// the working copy after removals. For example, existing numbers 10 and 20 with added
        /// numbers 30 and 20 throw.
        /// </summary>
        private void AddBomItems(IEventAwareObjectFactory uow, UpdateBomArguments arguments, BillOfMaterialFullDTO newBomDto)
        {
            var childSpecList = GetChildSpecList(arguments.ItemsToAdd);
            var emptyBomItems = uow.Belmebex.BillOfMaterial.GetEmptyBomItems(newBomDto, childSpecList);
            var validBomItems = GetValidBomItems(emptyBomItems);

            // The caller's ItemsToAdd list is passed directly to this overload, whose pairing step
            // removes matched entries from it.
            UpdateBomItemsWithInput(arguments.ItemsToAdd, validBomItems);
            if (!itemNumbersAreValid(validBomItems, newBomDto.BomItems))
            {
                throw new Exception("Duplicate item numbers are not allowed.");
            }
            newBomDto.BomItems.AddRange(validBomItems);
        }

        /// <summary>
        /// Changes are applied in list order, so a later change to the same property overwrites an
        /// earlier one.
        /// </summary>
        private void UpdateHeaderProperties(UpdateBomArguments arguments, BillOfMaterialFullDTO newBomDto)
        {
            foreach (var headerUpdateChange in arguments.HeaderChanges)
            {
                UpdateBomHeaderProperty(newBomDto, headerUpdateChange);
            }
        }

        /// <summary>
        /// Dispatches on the property name, comparing it with case-sensitive string equality
        /// against BomArguments member names taken from Utils.GetPropertyName. DESCRIPTION, UOM and
        /// TO_UNIT are stored as given, numeric properties go through getDecimalValue, and
        /// CALC_FLAG is validated. Any other name throws.
        /// </summary>
        private void UpdateBomHeaderProperty(BillOfMaterialFullDTO newBomHeader, UpdatePropertyArgument change)
        {
            var propertyName = change.PropertyName;

            if (propertyName == Utils.GetPropertyName<BomArguments, decimal?>(x => x.MAX_QTY))
            {
                newBomHeader.MaxQuantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, decimal?>(x => x.MIN_QTY))
            {
                newBomHeader.MinQuantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, decimal?>(x => x.BASE_QUANTITY))
            {
                newBomHeader.BaseQuantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, decimal?>(x => x.CONV_FACTOR))
            {
                newBomHeader.ConversionFactor = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, string>(x => x.DESCRIPTION))
            {
                newBomHeader.Description = change.NewPropertyValue;
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, decimal>(x => x.ALTERNATIVE))
            {
                newBomHeader.Alternative = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, decimal>(x => x.BOM_USAGE))
            {
                newBomHeader.BomUsage = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, decimal>(x => x.LO))
            {
                newBomHeader.Location = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, string>(x => x.UOM))
            {
                newBomHeader.Unit = change.NewPropertyValue;
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, string>(x => x.TO_UNIT))
            {
                newBomHeader.ToUnit = change.NewPropertyValue;
            }
            else if (propertyName == Utils.GetPropertyName<BomArguments, string>(x => x.CALC_FLAG))
            {
                // The header flag is a letter code, unlike item flags, which become nullable
                // booleans.
                newBomHeader.CalculationFlag = ToHeaderCalculationFlag(change.NewPropertyValue);
            }
            else
            {
                throw new Exception($"Property {propertyName} does not exists.");
            }
        }

        /// <summary>
        /// Maps null or empty to "N" and passes "B", "C", "N" or "Q" through unchanged; anything
        /// else throws. The check is case-sensitive, so "b" is rejected.
        /// </summary>
        private string ToHeaderCalculationFlag(string newPropertyValue)
        {
            if (string.IsNullOrEmpty(newPropertyValue))
            {
                return "N";
            }

            if (newPropertyValue != "B" && newPropertyValue != "C" && newPropertyValue != "N" && newPropertyValue != "Q")
            {
                throw new Exception("BomHeader CALC_FLAG value is not valid, the accepted values are: 'N', 'B', 'C', 'Q'");
            }

            return newPropertyValue;
        }
        /// <summary>
        /// Looks up each target by item number in the working copy (first match) and throws if it
        /// is absent, which aborts the whole UpdateBom call.
        /// </summary>
        private void UpdateBomItems(UpdateBomArguments arguments, BillOfMaterialFullDTO newBomDto)
        {
            foreach (var item in arguments.ItemsToUpdate)
            {
                var bomItem = newBomDto.BomItems.FirstOrDefault(x => x.ItemNumber == item.ITEM_NUMBER);

                if (bomItem == null)
                {
                    throw new Exception($"BomItem with item number {item.ITEM_NUMBER} does not exists.");
                }

                // Attributes are merged only inside this branch, so an entry with attributes but
                // null Changes leaves its attributes untouched.
                if (item.Changes != null)
                {
                    foreach (var change in item.Changes)
                    {
                        UpdateBomItemProperty(bomItem, change);
                    }

                    // Attributes are copied into a list that UpdateAttributes can modify, and the
                    // result is assigned back to the item.
                    var attributes = bomItem.Attributes != null ? bomItem.Attributes.ToList() : new List<AttributeDTO>();
                    Attributes.UpdateAttributes(attributes, item.Attributes);
                    bomItem.Attributes = attributes;
                }
            }
        }

        /// <summary>
        /// Same name dispatch as for headers, but against BomItemArguments names. UOM and TO_UNIT
        /// go through getStringValue, and CALC_FLAG becomes a nullable boolean rather than a letter
        /// code.
        /// </summary>
        private void UpdateBomItemProperty(BillOfMaterialItemFullDTO newBomItemDTO, UpdatePropertyArgument change)
        {
            var propertyName = change.PropertyName;

            if (propertyName == Utils.GetPropertyName<BomItemArguments, decimal?>(x => x.MAX_QTY))
            {
                newBomItemDTO.MaximumQuantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomItemArguments, decimal?>(x => x.MIN_QTY))
            {
                newBomItemDTO.MinimumQuantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomItemArguments, string>(x => x.UOM))
            {
                newBomItemDTO.Unit = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomItemArguments, string>(x => x.TO_UNIT))
            {
                newBomItemDTO.ToUnit = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomItemArguments, decimal?>(x => x.QUANTITY))
            {
                newBomItemDTO.Quantity = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomItemArguments, decimal?>(x => x.CONV_FACTOR))
            {
                newBomItemDTO.ConversionFactor = Utilities.getDecimalValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<BomItemArguments, string>(x => x.CALC_FLAG))
            {
                newBomItemDTO.CalculationFlag = Utilities.ToNullableBoolFromString(change.NewPropertyValue);
            }
            else
            {
                throw new Exception($"Property {propertyName} does not exists.");
            }
        }

        /// <summary>
        /// Returns false when any item in the second list shares an ItemNumber with any item in the
        /// first list, otherwise true. AddBomItems passes the added items first and the existing
        /// items second.
        /// </summary>
        private bool itemNumbersAreValid(List<BillOfMaterialItemFullDTO> bomItemsInList, List<BillOfMaterialItemFullDTO> newBomItems)
        {
            bool areValid = false;
            if (newBomItems.Any(x => bomItemsInList.Any(y => y.ItemNumber == x.ItemNumber)))
            {
                return areValid;
            }

            areValid = true;
            return areValid;
        }

        private List<BillOfMaterialItemFullDTO> GetValidBomItems(List<EmptyBomItemResultDTO> emptyBomItems)
        {
            // Keeps the BomItem of each valid result in the original order.
            return emptyBomItems.Where(x => x.IsValid).Select(x => x.BomItem).ToList();
        }

        private List<SpecificationKeysDTO> GetChildSpecList(BomArguments bomInput)
        {
            // A null item list yields no child keys, so the template request covers no components.
            if (bomInput.BOM_ITEMS == null)
            {
                return new List<SpecificationKeysDTO>();
            }

            return GetChildSpecList(bomInput.BOM_ITEMS);
        }

        /// <summary>
        /// Produces one key per argument item, in input order, from COMPONENT_SP and
        /// COMPONENT_VERSION; repeated components give repeated keys.
        /// </summary>
        private List<SpecificationKeysDTO> GetChildSpecList(List<BomItemArguments> bomItems)
        {
            var childSpecList = new List<SpecificationKeysDTO>();
            foreach (var bomItem in bomItems)
            {
                var child = new SpecificationKeysDTO()
                {
                    ID = bomItem.COMPONENT_SP,
                    Version = bomItem.COMPONENT_VERSION
                };
                childSpecList.Add(child);
            }
            return childSpecList;
        }

        private void UpdateBomItemsWithInput(BomArguments bomInput, List<BillOfMaterialItemFullDTO> bomItemDTOList)
        {
            // ToList gives the overload its own list, so its Remove calls leave bomInput.BOM_ITEMS
            // intact.
            UpdateBomItemsWithInput((bomInput.BOM_ITEMS ?? new List<BomItemArguments>()).ToList(), bomItemDTOList);
        }

        /// <summary>
        /// Pairs each template with the first remaining input that has the same COMPONENT_SP, then
        /// removes that input so it is not reused. With inputs A(item 10) and A(item 20) and two
        /// templates for A, the first template gets 10 and the second gets 20.
        /// </summary>
        private void UpdateBomItemsWithInput(List<BomItemArguments> bomInput, List<BillOfMaterialItemFullDTO> bomItemDTOList)
        {
            foreach (var bomItemDTO in bomItemDTOList)
            {
                //Replace known DTO properties with BomArguments
                var bomItemInput = bomInput.FirstOrDefault(x => x.COMPONENT_SP == bomItemDTO.ComponentSp);
                bomInput.Remove(bomItemInput);

                // ItemNumber is always taken from the input; the fields below override the
                // template only when the input supplies a value (non-null number or non-empty
                // string).
                bomItemDTO.ItemNumber = bomItemInput.ITEM_NUMBER;
                bomItemDTO.Quantity = bomItemInput.QUANTITY.HasValue ? bomItemInput.QUANTITY : bomItemDTO.Quantity;
                bomItemDTO.Unit = !string.IsNullOrEmpty(bomItemInput.UOM) ? bomItemInput.UOM : bomItemDTO.Unit;
                bomItemDTO.ToUnit = !string.IsNullOrEmpty(bomItemInput.TO_UNIT) ? bomItemInput.TO_UNIT : bomItemDTO.ToUnit;
                bomItemDTO.ConversionFactor = bomItemInput.CONV_FACTOR.HasValue ? bomItemInput.CONV_FACTOR : bomItemDTO.ConversionFactor;
                bomItemDTO.MaximumQuantity = bomItemInput.MAX_QTY.HasValue ? bomItemInput.MAX_QTY : bomItemDTO.MaximumQuantity;
                bomItemDTO.MinimumQuantity = bomItemInput.MIN_QTY.HasValue ? bomItemInput.MIN_QTY : bomItemDTO.MinimumQuantity;
                // A CALC_FLAG of "null" in any letter case counts as absent and keeps the template
                // value; other strings are converted to a nullable boolean.
                bomItemDTO.CalculationFlag = !string.IsNullOrEmpty(bomItemInput.CALC_FLAG) && bomItemInput.CALC_FLAG.ToLower() != "null" ? Utilities.ToNullableBoolFromString(bomItemInput.CALC_FLAG) : bomItemDTO.CalculationFlag;

                // Update attributes
                if (bomItemInput.Attributes != null)
                {
                    // Attributes are merged into a copy of the template's list, or into a new list
                    // when the template has none.
                    var attributes = bomItemDTO.Attributes != null ? bomItemDTO.Attributes.ToList() : new List<AttributeDTO>();
                    Attributes.UpdateAttributes(attributes, bomItemInput.Attributes);
                    bomItemDTO.Attributes = attributes;
                }
            }
        }

        /// <summary>
        /// Copies each header field into a new full DTO and derives ConversionQuantity as
        /// BaseQuantity times ConversionFactor. For example, 2 and 1.5 give 3.
        /// </summary>
        private BillOfMaterialFullDTO ToFullHeaderDTO(BillOfMaterialHeaderDTO headerDto)
        {
            var fullHeader = new BillOfMaterialFullDTO
            {
                SP = headerDto.SP,
                SP_Version = headerDto.SP_Version,
                MaterialValue = headerDto.MaterialValue,
                InfoCard = headerDto.InfoCard,
                InfoCardNodeNumber = headerDto.InfoCardNodeNumber,
                InfoFieldNodeNumber = headerDto.InfoFieldNodeNumber,
                InfoField = headerDto.InfoField,
                Location = headerDto.Location,
                Alternative = headerDto.Alternative,
                BomUsage = headerDto.BomUsage,
                BaseQuantity = headerDto.BaseQuantity,
                CalculationFlag = headerDto.CalculationFlag,
                ConversionFactor = headerDto.ConversionFactor,
                EnableEditing = headerDto.EnableEditing,
                Description = headerDto.Description,
                MaxQuantity = headerDto.MaxQuantity,
                MinQuantity = headerDto.MinQuantity,
                Unit = headerDto.Unit,
                ToUnit = headerDto.ToUnit,
                DefaultLayout = headerDto.DefaultLayout,
                DefaultLayoutVersion = headerDto.DefaultLayoutVersion,
                ConversionQuantity = headerDto.BaseQuantity * headerDto.ConversionFactor,
            };
            return fullHeader;
        }

        private void UpdateBomHeaderWithInput(BomArguments headerInput, BillOfMaterialFullDTO headerDTO)
        {
            // Location, usage, alternative and base quantity are always taken from input; the
            // fields after them keep the template value when the input is null or empty.
            headerDTO.Location = headerInput.LO;
            headerDTO.BomUsage = headerInput.BOM_USAGE;
            headerDTO.Alternative = headerInput.ALTERNATIVE;
            headerDTO.BaseQuantity = headerInput.BASE_QUANTITY;
            headerDTO.ConversionFactor = headerInput.CONV_FACTOR != null ? headerInput.CONV_FACTOR : headerDTO.ConversionFactor;
            headerDTO.MinQuantity = headerInput.MIN_QTY != null ? headerInput.MIN_QTY : headerDTO.MinQuantity;
            headerDTO.MaxQuantity = headerInput.MAX_QTY != null ? headerInput.MAX_QTY : headerDTO.MaxQuantity;
            headerDTO.Unit = !string.IsNullOrEmpty(headerInput.UOM) ? headerInput.UOM : headerDTO.Unit;
            headerDTO.ToUnit = !string.IsNullOrEmpty(headerInput.TO_UNIT) ? headerInput.TO_UNIT : headerDTO.ToUnit;
            headerDTO.Description = !string.IsNullOrEmpty(headerInput.DESCRIPTION) ? headerInput.DESCRIPTION : headerDTO.Description;
            // The flag is always replaced, so a missing CALC_FLAG sets "N" instead of keeping the
            // template's flag.
            headerDTO.CalculationFlag = ToHeaderCalculationFlag(headerInput.CALC_FLAG);
            // Recomputed after the overrides so it reflects the caller's base quantity and factor.
            // For example, base 100 and factor 0.5 give 50.
            headerDTO.ConversionQuantity = headerDTO.BaseQuantity * headerDTO.ConversionFactor;
        }

    }
}
