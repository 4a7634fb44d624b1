using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using RALSATO.Common.Models;
using Microsoft.AspNet.OData;
using RnD;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common.Enums;
using RnD.Model;
using RnD.Model.BaseTypes;

namespace RALSATO.Common.Operations
{
    // Queryable, not RnD.Common.Enums' EnumExtensions of the same signatures.
    using System.Linq;
    /// <summary>
    ///     A class providing Specification typed operations
    /// </summary>
    public class RndvSpOperations : EntityOperations
    {
        /// <summary>
        /// Gets the requested specification.
        /// </summary>
        /// <param name="bof">Business object factory</param>
        /// <param name="entityId">Specification Id</param>
        /// <param name="entityVersion">Specification Version</param>
        /// <returns>Specification entity</returns>
        /// <exception cref="RnD.Common.Exceptions.NotFoundException">Specification could not be found.</exception>
        public ISpecification GetSpecification(IEventAwareObjectFactory bof, decimal entityId, decimal? entityVersion)
        {
            return ((ICustomizationObjectFactory)bof.GetCustomizationObjectFactory).AdvancedAPI.Specification.GetSpecification(entityId, entityVersion);
        }

        /// <summary>
        /// Creates a Specification.
        /// </summary>
        /// <param name="bof">Business object factory</param>
        /// <param name="arguments">arguments</param>
        /// <returns>Specification</returns>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">The current user does not have write access to SpecificationType.</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Incomplete Context</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Value must be greater than 0</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">SpecificationType with ID {specificationTypeId} could not be found</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Specification Context could not be found for context with id {usedContext.ContextId}</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Specification Context could not be found</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">LifeCycle state with id {LifeCycle} was not found.</exception>
        /// <exception cref="RnD.Common.Exceptions.ValidationException">Specification is invalid. Please see details in Validation Messages.</exception>
        /// <exception cref="RnD.Common.Exceptions.ConflictException">A Specification already exists with the following values: SPEC_VALUE = {SP_VALUE}</exception>
        public ISpecification Create(IEventAwareObjectFactory bof, CreateSpecificationArguments arguments)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)bof.GetCustomizationObjectFactory;
            var contextKeys = GetSpecificationContextKeys(arguments);

            return customizationObjectFactory.AdvancedAPI.Specification.CreateSpecification(
                arguments.SP_VALUE,
                arguments.DESCRIPTION, 
                arguments.FR_VALUE, 
                arguments.STYPE, 
                arguments.LC, 
                contextKeys, 
                arguments.CONTEXT);
        }

        /// <summary>
        /// Create a new version of the specified specification
        /// </summary>
        /// <param name="bof">Business object factory</param>
        /// <param name="specificationId">Specification ID</param>
        /// <param name="specificationVersion">Specification Version</param>
        /// <returns>New Specification version</returns>
        /// <exception cref="RnD.Common.Exceptions.NotFoundException">Specification could not be found.</exception>
        /// <exception cref="RnD.Common.Exceptions.ConflictException">A Specification already exists with the following values: SPEC_VALUE = {SP_VALUE}</exception>
        public ISpecification CreateNewVersion(IEventAwareObjectFactory bof, decimal specificationId, decimal specificationVersion)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)bof.GetCustomizationObjectFactory;
            return customizationObjectFactory.AdvancedAPI.Specification.CreateNewVersion(specificationId, specificationVersion);
        }

        /// <summary>
        /// Copy Specification
        /// </summary>
        /// <param name="bof">Business object factory</param>
        /// <param name="specificationId">Specification ID</param>
        /// <param name="specificationVersion">Specification Version</param>
        /// <param name="arguments">copy specification arguments</param>
        /// <returns>New specification</returns>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Incomplete Context</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Value must be greater than 0</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">SpecificationType with ID {specificationTypeId} could not be found</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Specification Context could not be found for context with id {usedContext.ContextId}</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">Specification Context could not be found</exception>
        /// <exception cref="RnD.Common.Exceptions.BaseErrorCodeException">LifeCycle state with id {LifeCycle} was not found.</exception>
        /// <exception cref="RnD.Common.Exceptions.ValidationException">Specification is invalid. Please see details in Validation Messages.</exception>
        /// <exception cref="RnD.Common.Exceptions.ConflictException">A Specification already exists with the following values: SPEC_VALUE = {SP_VALUE}</exception>
        /// <exception cref="RnD.Common.Exceptions.NotFoundException">Specification could not be found.</exception>
        public ISpecification Copy(IEventAwareObjectFactory bof, decimal specificationId, decimal specificationVersion, CopySpecificationArguments arguments)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)bof.GetCustomizationObjectFactory;
            // Headers are read only when a frame number or life cycle is missing, so a caller that
            // supplies both skips both lookups; a missing SpecificationType alone does not trigger
            // them and is passed on as null.
            if (arguments.FrameNumber == null || arguments.LifeCycle == null)
            {
                var specHeader = bof.Belmebex.Specification.GetHeader(specificationId, specificationVersion);
                // The ?? keeps any value the caller gave; only null fields are filled, the frame
                // number from the source specification's header.
                arguments.FrameNumber = arguments.FrameNumber ?? specHeader.FrameShortDescription;
                // Life cycle and specification type come from the frame the source specification
                // was built on, not from the specification itself, so its header must be read
                // first.
                var frameHeader = bof.Belmebex.Frame.GetHeader(specHeader.FrameId, specHeader.FrameVersion);
                arguments.LifeCycle = arguments.LifeCycle ?? frameHeader.SpecificationLifeCycleId;
                arguments.SpecificationType = arguments.SpecificationType ?? frameHeader.SpecificationType;
            }
            // The arguments object is changed in place, so the caller sees the filled-in defaults
            // after this returns.
            return customizationObjectFactory.AdvancedAPI.Specification.CopySpecification(specificationId, specificationVersion, arguments);
        }

        /// <summary>
        ///     Provides a SpecificationResponse for a given specification.
        /// </summary>
        /// <param name="specification">Specification</param>
        /// <returns>SpecificationResponse</returns>
        public SpecificationResponse GetSpecificationResponse(ISpecification specification)
        {
            return new SpecificationResponse
            {
                SP = specification.ID.Value ,
                SP_VERSION = specification.Version.Value,
                SP_VALUE = specification.SpecificationValue,
            };
        }

        /// <summary>
        ///     Adds a new Attribute to a Specification and provides
        ///     the NewAttributeResult.
        /// </summary>
        /// <param name="uow">EventAwareObjectFactory</param>
        /// <param name="SP">SP</param>
        /// <param name="SPVERSION">SPVERSION</param>
        /// <param name="newAttribute">NewAttribute</param>
        /// <returns>NewAttributeResult</returns>
        public NewAttributeResult AddAttributeToSpecification(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, NewAttribute newAttribute)
        {
            // The header is looked up by short description, then its value and parent are set to
            // tie it to this specification version before assigning.
            var attribute = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            attribute.Value = newAttribute.VALUE;
            attribute.ParentId = SP;
            attribute.ParentVersion = SPVERSION;
            // The returned attribute's sequence is read with .Value, so a result without a
            // sequence throws.
            var assignedAttribute = uow.Belmebex.SpecificationAttributes.AssignAttribute(attribute);
            return new NewAttributeResult
            {
                AUSEQ = assignedAttribute.Sequence.Value,
                VALUE = assignedAttribute.Value,
                SHORT_DESC = assignedAttribute.ShortDescription,
            };
        }

        /// <summary>
        ///     Updates the attribute value
        /// </summary>
        /// <param name="uow">EventAwareObjectFactory</param>
        /// <param name="SP">SP</param>
        /// <param name="SPVERSION">SPVERSION</param>
        /// <param name="attribute">attribute</param>
        /// <returns>boolean</returns>
        public bool UpdateSpecAttribute(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, AttributeValue attribute)
        {
            // GetHeaders is already filtered by SP and SPVERSION; the parent checks in the
            // predicate also drop headers with no parent set.
            var items = uow.Belmebex.SpecificationAttributes.GetHeaders(SP, SPVERSION).ToList();
            var specificationAttribute = items.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ &&
                                                                                 a.ParentId.HasValue && a.ParentId.Value == SP &&
                                                                                 a.ParentVersion.HasValue && a.ParentVersion.Value == SPVERSION);

            // False means no attribute with this sequence exists on this specification version;
            // nothing is updated.
            if (specificationAttribute is null)
            {
                return false;
            }

            specificationAttribute.Value = attribute.VALUE;

            uow.Belmebex.SpecificationAttributes.UpdateAttribute(specificationAttribute);

            return true;
        }

        /// <summary>
        ///     Remove a specified attribute
        /// </summary>
        /// <param name="uow">EventAwareObjectFactory</param>
        /// <param name="SP">SP</param>
        /// <param name="SPVERSION">SPVERSION</param>
        /// <param name="attribute">attribute</param>
        /// <returns>boolean</returns>
        public bool RemoveSpecAttribute(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, AttributeToRemove attribute)
        {
            var attributeToBeRemoved = uow.Belmebex.SpecificationAttributes.GetHeaders(SP, SPVERSION)
                .FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ &&
                                     a.ParentId.HasValue && a.ParentId.Value == SP &&
                                     a.ParentVersion.HasValue && a.ParentVersion.Value == SPVERSION);

            // False means nothing matched the sequence and nothing was deleted.
            if (attributeToBeRemoved is null)
            {
                return false;
            }

            uow.Belmebex.SpecificationAttributes.DeleteAttribute(attributeToBeRemoved);
            return true;
        }

        /// <summary>
        /// Add access right
        /// </summary>
        /// <param name="uow">EventAwareObjectFactory</param>
        /// <param name="SP">SP</param>
        /// <param name="SPVERSION">SPVERSION</param>
        /// <param name="accessRight">accessRight</param>
        /// <exception cref="Exception">Access Right not found</exception>
        /// <exception cref="Exception">Only one identifier should be provided!</exception>
        /// <exception cref="Exception">Access Right Incorrect. Please write one of the following: W, R.</exception>
        /// <exception cref="Exception">Specification can not be found.</exception>
        /// <exception cref="Exception">Specification can not be modified.</exception>
        public void AddAccesRight(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, AccessRightArguments accessRight)
        {
            // The specification is loaded twice; specNew is edited below while specOld keeps the
            // stored state so UpdateAccessRights can compare the two.
            var specNew = uow.Belmebex.Specification.GetFull(SP, SPVERSION);
            ValidateSpec(specNew);

            // This must be a separate load rather than a reference to specNew, or the old and new
            // states would change together.
            var specOld = uow.Belmebex.Specification.GetFull(SP, SPVERSION);

            // Input is checked only after the specification is known to exist and be modifiable,
            // so a missing or locked specification is reported first.
            ValidateInput(accessRight);

            // The match uses only the identifier that was given: the user id when set, otherwise
            // the profile id.
            var accessRightToAdd = uow.AccessRightDefinition.GetAssignableAccessRights()
                .FirstOrDefault(ar => accessRight.USER_ID != null ? ar.UserId == accessRight.USER_ID : ar.UserProfileId == accessRight.USER_PROFILE_ID);

            // Throws when no assignable access right matches either identifier.
            if (accessRightToAdd == null)
            {
                throw new Exception("Access Right not found");
            }

            // The access type on the found entry is overwritten with "W" or "R" before it is
            // added.
            accessRightToAdd.AccessType = accessRight.ACCESS_TYPE;

            // Nothing here checks whether the specification already holds a right for this user or
            // profile, so a second call adds a duplicate entry.
            specNew.AccessRights.Add(accessRightToAdd);

            uow.Belmebex.SpecificationAccessRights.UpdateAccessRights(specNew, specOld);
        }

        /// <summary>
        /// Removes Access Right
        /// </summary>
        /// <param name="uow">EventAwareObjectFactory</param>
        /// <param name="SP">SP</param>
        /// <param name="SPVERSION">SPVERSION</param>
        /// <param name="accessRight">accessRight</param>
        public void RemoveAccesRight(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, AccessRightArgumentsBase accessRight)
        {
            var specNew = uow.Belmebex.Specification.GetFull(SP, SPVERSION);
            ValidateSpec(specNew);

            var specOld = uow.Belmebex.Specification.GetFull(SP, SPVERSION);

            ValidateInput(accessRight);

            // Same match as when adding: only the identifier that was given is compared.
            var accessRightToRemove = specNew.AccessRights.FirstOrDefault(ar => accessRight.USER_ID != null ? ar.UserId == accessRight.USER_ID : ar.UserProfileId == accessRight.USER_PROFILE_ID);

            // If nothing matches, the null result is passed to Remove, which on a List returns
            // false, and the update below still runs with unchanged rights.
            specNew.AccessRights.Remove(accessRightToRemove);

            uow.Belmebex.SpecificationAccessRights.UpdateAccessRights(specNew, specOld);
        }

        /// <summary>
        /// Updates an Access Rights
        /// </summary>
        /// <param name="uow">EventAwareObjectFactory</param>
        /// <param name="SP">SP</param>
        /// <param name="SPVERSION">SPVERSION</param>
        /// <param name="accessRight">accessRight</param>
        /// <exception cref="Exception">Access Right not found</exception>
        public void UpdateAccesRight(IEventAwareObjectFactory uow, decimal SP, decimal SPVERSION, AccessRightArguments accessRight)
        {
            var specNew = uow.Belmebex.Specification.GetFull(SP, SPVERSION);
            ValidateSpec(specNew);

            var specOld = uow.Belmebex.Specification.GetFull(SP, SPVERSION);

            ValidateInput(accessRight);

            // Same match; only the first matching entry has its access type changed.
            var accessRightToUpdate = specNew.AccessRights.FirstOrDefault(ar => accessRight.USER_ID != null ? ar.UserId == accessRight.USER_ID : ar.UserProfileId == accessRight.USER_PROFILE_ID);

            if (accessRightToUpdate == null)
            {
                throw new Exception("Access Right not found");
            }
            accessRightToUpdate.AccessType = accessRight.ACCESS_TYPE;

            uow.Belmebex.SpecificationAccessRights.UpdateAccessRights(specNew, specOld);
        }

        /// <summary>
        /// Supplying both identifiers is rejected; supplying neither is rejected too.
        /// </summary>
        private void ValidateInput(AccessRightArgumentsBase accessRightBase)
        {
            if (accessRightBase.USER_ID != null && accessRightBase.USER_PROFILE_ID != null)
            {
                throw new Exception("Only one identifier should be provided!");
            }

            if (accessRightBase.USER_ID == null && accessRightBase.USER_PROFILE_ID == null)
            {
                throw new Exception("One identifier should be provided!");
            }

            // The access type is checked only for AccessRightArguments; the base type used for
            // removal carries none.
            if (accessRightBase is AccessRightArguments accessRight && !ValidAccessRightType(accessRight.ACCESS_TYPE))
            {
                throw new Exception("Access Right Incorrect. Please write one of the following: W, R.");
            }
        }

        private void ValidateSpec(SpecificationFullDTO specNew)
        {
            if (specNew == null)
            {
                throw new Exception("Specification can not be found.");
            }

            // Only the No value blocks changes; any other AllowModify value is let through.
            if (specNew.AllowModify == AllowModify.No)
            {
                throw new Exception("Specification can not be modified.");
            }
        }

        private bool ValidAccessRightType(string accessRightType)
        {
            // The comparison is exact and case-sensitive, so "w" or " W" are rejected; null is
            // rejected too.
            if (accessRightType == "W" || accessRightType == "R")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Builds (position, value) pairs for each non-null context key, keeping its slot number 1
        /// to 5, so skipped keys leave gaps. Example: only keys 1 and 3 set gives [(1, key1), (3,
        /// key3)]. Empty strings are kept; only null is dropped.
        /// </summary>
        private List<Tuple<decimal, string>> GetSpecificationContextKeys(CreateSpecificationArguments arguments)
        {
            var list = new List<Tuple<decimal, string>>();
            if (arguments.CONTEXT_KEY1 != null)
            {
                list.Add(new Tuple<decimal, string>(1, arguments.CONTEXT_KEY1));
            }
            if (arguments.CONTEXT_KEY2 != null)
            {
                list.Add(new Tuple<decimal, string>(2, arguments.CONTEXT_KEY2));
            }
            if (arguments.CONTEXT_KEY3 != null)
            {
                list.Add(new Tuple<decimal, string>(3, arguments.CONTEXT_KEY3));
            }
            if (arguments.CONTEXT_KEY4 != null)
            {
                list.Add(new Tuple<decimal, string>(4, arguments.CONTEXT_KEY4));
            }
            if (arguments.CONTEXT_KEY5 != null)
            {
                list.Add(new Tuple<decimal, string>(5, arguments.CONTEXT_KEY5));
            }

            return list;
        }
    }
}
