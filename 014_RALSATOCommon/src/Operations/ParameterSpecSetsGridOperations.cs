/*
 * Applies one batch of removals, updates and additions to the parameter spec set grid of a
 * specification info field, then saves the result. UpdatePPSG checks the info field and loads the
 * current rows twice: one copy stays as the before-image and the other is edited. It then caches
 * the grid's attribute layout columns in auLayoutDetails and runs removal, update and addition in
 * that fixed order on the edited list. Updates and additions both read auLayoutDetails, which is
 * instance state, so each call refills it before it is used. Every rule violation throws a plain
 * Exception before the final Update call, so nothing is saved.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.BusinessLayer.Interfaces.Factory;
using RALSATO.Common.Models;
using RnD.Common;
using RnD.Common.Enums;

namespace RALSATO.Common.Operations
{
    public class ParameterSpecSetsGridOperations
    {

        /// <summary>
        /// Both helper objects are created on first use by the properties below and then reused for
        /// the life of the instance.
        /// </summary>
        private Utilities _mUtilities;
        AttributeOperations _attributes;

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
                if (_attributes == null)
                {
                    _attributes = new AttributeOperations();
                }
                return _attributes;
            }
        }

        /// <summary>
        /// SP and SP_VERSION identify the specification, and the remaining decimals identify the
        /// info card and info field. Each of the three lists in arguments may be null or empty, and
        /// is then skipped.
        /// </summary>
        public void UpdatePPSG(IEventAwareObjectFactory uow, decimal SP, decimal SP_VERSION, decimal IC, decimal ICNODE, decimal II, decimal IINODE, UpdateParameterSpecSetArguments arguments)
        {
            // Stops before any data is read unless the addressed info field exists and is a
            // parameter profile spec set grid.
            if (!uow.Belmebex.InfoFieldParameterSpecSet.IsPPSGInfoField(SP, SP_VERSION, IC, ICNODE, II, IINODE))
            {
                throw new Exception("InfoField doesn't exists or it is not a Parameter Profile Spec Set Grid Infofield");
            }

            // Specification Infofield for ID and Version
            InfoFieldFullDTO specInfofield = uow.Belmebex.SpecificationInfoField.GetLazy(SP, SP_VERSION, ICNODE, II);

            // The two GetAll calls produce separate collections, so removing from or adding to the
            // edited list leaves the before-image list intact.
            var specSetsBeforeUpdate = uow.Belmebex.SpecificationParameterSpecSet.GetAll(specInfofield.ParameterSpecSetGrid, SP, SP_VERSION);
            var specSetsList = uow.Belmebex.SpecificationParameterSpecSet.GetAll(specInfofield.ParameterSpecSetGrid, SP, SP_VERSION).ToList();

            // Must run before UpdateSpecSets and AddSpecSets, because both look up attribute
            // columns in auLayoutDetails.
            SetLayoutDetails(uow, specInfofield);

            // Removal runs first, so an update that names a sequence removed in the same call
            // fails with "does not exist".
            if (arguments.ItemsToRemove != null && arguments.ItemsToRemove.Any())
            {
                specSetsList = RemoveSpecSets(arguments.ItemsToRemove.ToList(), specSetsList);
            }

            if (arguments.ItemsToUpdate != null && arguments.ItemsToUpdate.Any())
            {
                UpdateSpecSets(uow, specInfofield, arguments.ItemsToUpdate, specSetsList);
            }

            if (arguments.ItemsToAdd != null && arguments.ItemsToAdd.Any())
            {
                // Takes the higher of the maximum sequence before and after removal, so a new row
                // never reuses the sequence of a row removed in this same call. For example, with
                // sequences 1, 2 and 5 and row 5 removed, new rows still start at 6, not 3. With
                // no spec sets at all, new rows start at 1.
                decimal maxSeq = GetMaxSequence(specSetsBeforeUpdate.ToList(), specSetsList);

                specSetsList = AddSpecSets(uow, SP, SP_VERSION, ICNODE, specInfofield, arguments.ItemsToAdd, specSetsList, maxSeq);
            }

            // The original grid keeps its default LayoutDetails, while the new grid is given an
            // empty list.
            PPSGGridFullDTO originalSpecSets = new PPSGGridFullDTO();
            PPSGGridFullDTO newSpecSets = new PPSGGridFullDTO();


            originalSpecSets.SpecSet = specSetsBeforeUpdate.ToList();
            newSpecSets.SpecSet = specSetsList;
            newSpecSets.LayoutDetails = new List<LayoutDetailDTO>();

            // Persists the difference between the edited rows and the before-image against the
            // info field.
            uow.Belmebex.SpecificationParameterSpecSet.Update(newSpecSets, originalSpecSets, specInfofield);
        }

        /// <summary>
        /// Rows are matched by Sequence, and only rows with FrequencyType.Static may be removed.
        /// The passed list is changed in place and returned. If the same sequence is listed twice,
        /// the second lookup finds nothing and throws.
        /// </summary>
        private List<ParameterPPSGFullDTO> RemoveSpecSets(List<SpecSetIdentifier> itemsToRemove, List<ParameterPPSGFullDTO> newSpecSetList)
        {
            foreach (var item in itemsToRemove)
            {
                var parameter = newSpecSetList.FirstOrDefault(x => x.Sequence == item.PR_SEQUENCE);

                if (parameter == null)
                {
                    throw new Exception(string.Format("The spec set with sequence {0} can't be removed, because it does not exist.", item.PR_SEQUENCE));
                }

                if (parameter.FrequencyType != FrequencyType.Static)
                {
                    throw new Exception(string.Format("The spec set with sequence {0} can't be removed, it is added with frequency type {1}.", item.PR_SEQUENCE, parameter.FrequencyType));
                }

                newSpecSetList.Remove(parameter);
            }

            return newSpecSetList;
        }

        /// <summary>
        /// For each argument, the unit is checked, a row is built from the parameter's defaults,
        /// and the row gets the next sequence. For example, with maxSequence 6 and two arguments,
        /// the rows get 7 and 8. Each row is appended to newSpecSets, so later arguments see
        /// earlier ones when order numbers are derived.
        /// </summary>
        private List<ParameterPPSGFullDTO> AddSpecSets(IEventAwareObjectFactory uow, decimal SP, decimal SP_VERSION, decimal ICNODE, InfoFieldDTO infofield, List<AddSpecSetArgument> arguments, List<ParameterPPSGFullDTO> newSpecSets, decimal maxSequence)
        {
            foreach (var argument in arguments)
            {
                // The unit is checked only when one is given and non-empty. Otherwise the default
                // unit from the parameter is used.
                if (!string.IsNullOrEmpty(argument.UNIT))
                {
                    // The allowed units are looked up by the info field's ID and version, together
                    // with the parameter in argument.PR.
                    VerifyUnitArgument(uow, infofield.ID.Value, infofield.ObjectVersion.Value, argument.PR, argument.UNIT);
                }

                ParameterPPSGFullDTO dto = GetParameterSpecSetFromArgument(uow, SP, SP_VERSION, ICNODE, infofield.InfoFieldNodeNumber.Value, argument);

                maxSequence += 1;
                dto.Sequence = maxSequence;
                // The order number is taken from the current list, which already holds rows added
                // earlier in this loop, so each added row gets the next number. An empty list
                // starts from the default value.
                dto.OrderNumber = newSpecSets.Select(x => x.OrderNumber).DefaultIfEmpty().Max() + 1;
                //Add Attributes
                if (argument.Attributes != null)
                {
                    // The resolved attributes get their sequences from the cached layout columns.
                    // An attribute with no matching column throws, which stops the whole batch.
                    List<AttributeDTO> attributes = Attributes.GetAddedAttributes(uow, argument.Attributes);

                    UpdateAttributeSequenceFromLayout(attributes, argument.PR);

                    // Added attributes are appended to any attributes that the default row already
                    // carries.
                    var specSetAttributes = dto.Attributes != null ? dto.Attributes.ToList() : new List<AttributeDTO>();
                    specSetAttributes.AddRange(attributes);
                    dto.Attributes = specSetAttributes;
                }

                newSpecSets.Add(dto);
            }

            return newSpecSets;
        }

        /// <summary>
        /// Starts from the row the repository derives from the parameter and version, and overrides
        /// each value only when the argument supplies it. ValueS is the exception: it is always
        /// replaced, even by null.
        /// </summary>
        private ParameterPPSGFullDTO GetParameterSpecSetFromArgument(IEventAwareObjectFactory uow, decimal SP, decimal SP_VERSION, decimal ICNODE, decimal IINODE, AddSpecSetArgument argument)
        {
            ParameterPPSGFullDTO dto = uow.Belmebex.InfoFieldParameterSpecSet.GetSpecSetFromParameter(SP, SP_VERSION, ICNODE, IINODE, argument.PR, argument.PR_VERSION);

            // set the specset values from the argument
            dto.Format = argument.FORMAT ?? dto.Format;
            // Numeric arguments are converted to the DTO's double values through their string form
            // with getDoubleValue.
            dto.HighDeviation = argument.HIGH_DEV.HasValue ? Utilities.getDoubleValue(argument.HIGH_DEV.ToString()) : dto.HighDeviation;
            dto.HighLimit = argument.HIGH_LIMIT.HasValue ? Utilities.getDoubleValue(argument.HIGH_LIMIT.ToString()) : dto.HighLimit;
            dto.HighSpec = argument.HIGH_SPEC.HasValue ? Utilities.getDoubleValue(argument.HIGH_SPEC.ToString()) : dto.HighSpec;
            dto.LowDeviation = argument.LOW_DEV.HasValue ? Utilities.getDoubleValue(argument.LOW_DEV.ToString()) : dto.LowDeviation;
            dto.LowLimit = argument.LOW_LIMIT.HasValue ? Utilities.getDoubleValue(argument.LOW_LIMIT.ToString()) : dto.LowLimit;
            dto.LowSpec = argument.LOW_SPEC.HasValue ? Utilities.getDoubleValue(argument.LOW_SPEC.ToString()) : dto.LowSpec;
            dto.RelativeHighDeviation = argument.REL_HIGH_DEV ?? dto.RelativeHighDeviation;
            dto.RelativeLowDeviation = argument.REL_LOW_DEV ?? dto.RelativeLowDeviation;
            dto.Target = argument.TARGET.HasValue ? Utilities.getDoubleValue(argument.TARGET.ToString()) : dto.Target;
            dto.Unit = argument.UNIT ?? dto.Unit;
            dto.ValueS = argument.VALUE_S;

            return dto;

        }

        /// <summary>
        /// Rows are found by Sequence in the list that removals have already shortened. A missing
        /// sequence throws, and earlier items in the loop have then been changed only in memory.
        /// </summary>
        private void UpdateSpecSets(IEventAwareObjectFactory uow, InfoFieldDTO infoField, List<UpdateSpecSetArgument> itemsToUpdate, List<ParameterPPSGFullDTO> specSets)
        {

            foreach (var item in itemsToUpdate)
            {
                ParameterPPSGFullDTO parameter = specSets.FirstOrDefault(x => x.Sequence == item.PR_SEQUENCE);

                if (parameter == null)
                {
                    throw new Exception(string.Format("Parameter with sequence {0} does not exist.", item.PR_SEQUENCE));
                }

                // Property changes are only applied when Changes is not null. Attributes are
                // applied independently of property changes.
                if (item.Changes != null)
                {
                    // A unit change is checked against the units allowed for the row's
                    // ParameterDefinition before any property of this item is applied.
                    UpdatePropertyArgument unitChange = item.Changes.FirstOrDefault(x => x.PropertyName == Utils.GetPropertyName<SpecSetProperties, string>(y => y.UNIT));
                    if (unitChange != null)
                    {
                        VerifyUnitArgument(uow, infoField.ID.Value, infoField.ObjectVersion.Value, parameter.ParameterDefinition.Value, unitChange.NewPropertyValue);
                    }

                    //Update properties
                    foreach (UpdatePropertyArgument change in item.Changes)
                    {
                        UpdatePPSGProperty(parameter, change);
                    }
                }

                if (item.Attributes != null)
                {
                    UpdateSpecSetAttribute(item.Attributes, parameter);
                }
            }
        }

        /// <summary>
        /// An attribute value is matched first by its sequence (AUSEQ) among the row's attributes.
        /// If there is no match, the layout column with that sequence gives the attribute ID. The
        /// attribute with that ID then receives the column's sequence and the new value. If the row
        /// has no attribute with that ID, the value is not applied. The method throws only when no
        /// layout column has the sequence.
        /// </summary>
        private void UpdateSpecSetAttribute(List<AttributeValue> attributesArgument, ParameterPPSGFullDTO newSpecSetDTO)
        {
            List<AttributeDTO> attributes = newSpecSetDTO.Attributes != null ? newSpecSetDTO.Attributes.ToList() : new List<AttributeDTO>();

            foreach (var attribute in attributesArgument)
            {
                AttributeDTO dbAttribute = attributes.FirstOrDefault(x => x.Sequence == attribute.AUSEQ);
                if (dbAttribute == null)
                {
                    LayoutDetailDTO auLayoutDetail = auLayoutDetails.FirstOrDefault(x => x.Sequence == attribute.AUSEQ);
                    if (auLayoutDetail != null)
                    {
                        decimal attributeId = GetAttributeIdFromLayoutDetail(auLayoutDetail, newSpecSetDTO);

                        var dbAttr = attributes.FirstOrDefault(x => x.ID == attributeId);
                        if (dbAttr != null)
                        {
                            dbAttr.Sequence = auLayoutDetail.Sequence;
                            dbAttr.Value = attribute.VALUE;
                        }
                    }
                    else
                    {
                        throw new Exception(string.Format("Attribute with sequence {0} does not exist.", attribute.AUSEQ));
                    }
                }
                else
                {
                    dbAttribute.Value = attribute.VALUE;
                }
            }
        }

        /// <summary>
        /// For a static column whose ColumnType has the form prefix@42, the ID is the part after
        /// '@', here 42. For a dynamic column, the ID comes from the entry that matches both the
        /// row's parameter definition and its sequence. When nothing matches, 0 is returned.
        /// </summary>
        private decimal GetAttributeIdFromLayoutDetail(LayoutDetailDTO auLayout, ParameterPPSGFullDTO newSpecSetDTO)
        {
            decimal id = default(decimal);

            // This static branch is taken only when DynamicAttributeIds is null. A non-null list
            // always goes to the dynamic lookup, even when ColumnType also carries an ID.
            if (auLayout.DynamicAttributeIds == null && auLayout.ColumnType.Split('@').Length > 1)
            {
                id = Utilities.getDecimalValue(auLayout.ColumnType.Split('@')[1]).Value;
            }
            else
            {
                var parameterDyn = auLayout.DynamicAttributeIds.FirstOrDefault(x => x.ID == newSpecSetDTO.ParameterDefinition && x.Sequence == newSpecSetDTO.Sequence);

                if (parameterDyn != null)
                {
                    id = parameterDyn.AttributeId.Value;
                }
            }

            return id;
        }

        /// <summary>
        /// The property name is compared with the names that Utils.GetPropertyName derives from
        /// SpecSetProperties. Text properties go through getStringValue and numeric ones through
        /// getDoubleValue. Any other name throws, which stops the whole batch.
        /// </summary>
        private void UpdatePPSGProperty(ParameterPPSGFullDTO newSpecSetDTO, UpdatePropertyArgument change)
        {
            string propertyName = change.PropertyName;
            if (propertyName == Utils.GetPropertyName<SpecSetProperties, string>(x => x.FORMAT))
            {
                newSpecSetDTO.Format = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, string>(x => x.UNIT))
            {
                newSpecSetDTO.Unit = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.LOW_DEV))
            {
                newSpecSetDTO.LowDeviation = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.LOW_LIMIT))
            {
                newSpecSetDTO.LowLimit = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.LOW_SPEC))
            {
                newSpecSetDTO.LowSpec = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.HIGH_DEV))
            {
                newSpecSetDTO.HighDeviation = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.HIGH_LIMIT))
            {
                newSpecSetDTO.HighLimit = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.HIGH_SPEC))
            {
                newSpecSetDTO.HighSpec = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, decimal?>(x => x.TARGET))
            {
                newSpecSetDTO.Target = Utilities.getDoubleValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, string>(x => x.VALUE_S))
            {
                newSpecSetDTO.ValueS = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, string>(x => x.REL_HIGH_DEV))
            {
                newSpecSetDTO.RelativeHighDeviation = Utilities.getStringValue(change.NewPropertyValue);
            }
            else if (propertyName == Utils.GetPropertyName<SpecSetProperties, string>(x => x.REL_LOW_DEV))
            {
                newSpecSetDTO.RelativeLowDeviation = Utilities.getStringValue(change.NewPropertyValue);
            }
            else
            {
                throw new Exception(string.Format("Property {0} does not exists.", propertyName));
            }
        }

        /// <summary>
        /// Keeps only the layout columns whose ColumnType contains '@' and whose prefix equals the
        /// description of Attribute or AttributeAddUpdate. If the grid is null, auLayoutDetails
        /// keeps its previous content, which is either the initial empty list or the columns from
        /// an earlier call on this instance.
        /// </summary>
        private void SetLayoutDetails(IEventAwareObjectFactory uow, InfoFieldDTO infoField)
        {
            if (infoField.ParameterSpecSetGrid != null)
            {
                List<LayoutDetailDTO> layouts = infoField.ParameterSpecSetGrid.LayoutDetails.ToList();

                auLayoutDetails = layouts.Where(x => (x.ColumnType.Split('@').Length > 1 && x.ColumnType.Split('@')[0] == LayoutColumnType.Attribute.GetDescription()) || (x.ColumnType.Split('@').Length > 1 && x.ColumnType.Split('@')[0] == LayoutColumnType.AttributeAddUpdate.GetDescription())).ToList();
            }
        }

        /// <summary>
        /// DefaultIfEmpty makes an empty list count as 0, so two empty lists give 0.
        /// </summary>
        private decimal GetMaxSequence(List<ParameterPPSGFullDTO> oldSpecSets, List<ParameterPPSGFullDTO> newSpecSets)
        {
            decimal oldMaxSeq = oldSpecSets.Select(x => x.Sequence).DefaultIfEmpty().Max();
            decimal newMaxSeq = newSpecSets.Select(x => x.Sequence).DefaultIfEmpty().Max();

            return oldMaxSeq > newMaxSeq ? oldMaxSeq : newMaxSeq;
        }

        /// <summary>
        /// Throws unless the unit equals, by Equals, one of the units the repository allows for
        /// this parameter in the given info field version.
        /// </summary>
        private void VerifyUnitArgument(IEventAwareObjectFactory uow, decimal II, decimal II_VERSION, decimal PR, string unit)
        {
            if (!uow.Belmebex.InfoFieldParameterSpecSet.GetSpecificationParameterUnits(II, II_VERSION, PR).ToList().Any(x => x.Equals(unit)))
            {
                throw new Exception(string.Format("The Unit {0} can't be set.", unit));
            }
        }

        /// <summary>
        /// A layout column matches when the part after '@' equals the attribute ID, or when its
        /// dynamic entries pair this parameter with that attribute ID. The first matching column
        /// sets the sequence. If no column matches, the method throws.
        /// </summary>
        private void UpdateAttributeSequenceFromLayout(List<AttributeDTO> attributes, decimal PR)
        {
            foreach (AttributeDTO attribute in attributes)
            {
                // Split('@')[1] is evaluated for every cached column, which relies on
                // SetLayoutDetails having kept only columns that contain '@'.
                LayoutDetailDTO layout = auLayoutDetails.FirstOrDefault(x => x.ColumnType.Split('@')[1] == attribute.ID.ToString() || (x.DynamicAttributeIds != null && x.DynamicAttributeIds.Where(y => y.ID.Value == PR && y.AttributeId.Value == attribute.ID.Value).Any()));
                if (layout != null)
                {
                    attribute.Sequence = layout.Sequence;
                }
                else
                {
                    throw new Exception(string.Format("The Attribute {0} does not exist in layout. It can be added to the parameter spec set.", attribute.ShortDescription));
                }
            }
        }

        /// <summary>
        /// Holds the attribute layout columns of the current grid. SetLayoutDetails fills it, and
        /// the add and update paths read it to map attribute sequences and IDs.
        /// </summary>
        private List<LayoutDetailDTO> auLayoutDetails = new List<LayoutDetailDTO>();

    }   
}
