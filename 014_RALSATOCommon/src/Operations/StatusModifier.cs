/*
 * Changes the status of an entity through the customization API after checking that the move is an
 * allowed transition. ChangeStatus resolves the customization object for the entity, requires the
 * entity to be status-changing, validates the target against the transitions the factory returns,
 * then dispatches to the API area matching the customization object's type. Validation never
 * returns false: a same-status request or a target missing from the transitions throws, so a call
 * that returns has passed both checks. A second validation overload works from a raw status, life
 * cycle and version instead of an entity.
 */
using RnD;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Common.Interfaces;
using RnD.Model;
using System;
using System.Linq;
using System.Collections.Generic;

namespace RALSATO.Common.Operations
{
    public class StatusModifier
    {
        /// <summary>
        /// Throws NotSupportedException when the entity is not an IStatusChangingEntity, and again
        /// from CallStatusChange when its customization object is of no handled type.
        /// </summary>
        public void ChangeStatus(IEventAwareObjectFactory bof, IEntity entity, decimal statusTo, string statusChangeComment)
        {
            // A direct cast, so a customization factory of any other type throws
            // InvalidCastException here.
            var customization = (ICustomizationObjectFactory)bof.GetCustomizationObjectFactory;

            var customizationObject = customization.API.CustomizationHelper.GetCustomizationObjectForEntity(entity);

            if (!(entity is IStatusChangingEntity statusChangingEntity)) throw new NotSupportedException("The given type is not supported!");

            // The transition check runs on the entity itself, while the change is then applied to
            // its customization object.
            var hasValidateStatus = ValidateStatus(bof, statusChangingEntity, statusTo);
            if (hasValidateStatus)
                CallStatusChange(customizationObject, customization, statusTo, statusChangeComment);
        }

        /// <summary>
        /// Dispatches on the runtime type of the customization object to ChangeStatus on the
        /// matching AdvancedAPI area; the first matching case wins, so an object implementing
        /// several of these interfaces goes to the earliest listed. It does no transition check of
        /// its own, so a direct call skips ValidateStatus.
        /// </summary>
        public void CallStatusChange(object customizationObject, ICustomizationObjectFactory customization, decimal statusTo, string statusChangeComment)
        {
            switch (customizationObject)
            {
                case ISample sample:
                    customization.AdvancedAPI.Sample.ChangeStatus(sample, statusTo, statusChangeComment);
                    break;
                case IRequest request:
                    customization.AdvancedAPI.Request.ChangeStatus(request, statusTo, statusChangeComment);
                    break;
                case IInfoCard infoCard:
                    customization.AdvancedAPI.InfoCard.ChangeStatus(infoCard, statusTo, statusChangeComment);
                    break;
                case IParameterGroup parameterGroup:
                    customization.AdvancedAPI.ParameterGroup.ChangeStatus(parameterGroup, statusTo, statusChangeComment);
                    break;
                case IParameter parameter:
                    customization.AdvancedAPI.Parameter.ChangeStatus(parameter, statusTo, statusChangeComment);
                    break;
                case IMethod method:
                    customization.AdvancedAPI.Method.ChangeStatus(method, statusTo, statusChangeComment);
                    break;
                case ISpecification specification:
                    customization.AdvancedAPI.Specification.ChangeStatus(specification, statusTo, statusChangeComment);
                    break;
                default:
                    throw new NotSupportedException("The given type is not supported!");
            }
        }

        /// <summary>
        /// Rejects two cases by throwing: a target equal to the current SS, and a target absent
        /// from the transition headers the factory returns for the entity. Example: SS 2 with
        /// statusTo 2 throws at once; SS 2 with headers leading to 3 and 4 accepts 4 and throws for
        /// 5.
        /// </summary>
        internal bool ValidateStatus(IEventAwareObjectFactory bof, IStatusChangingEntity entity, decimal statusTo)
        {
            if (entity.SS == statusTo)
                throw new Exception("The entity's status and the given status are the same");

            var statuses = new List<StatusTransitionDTO>();
            // Copied into a list so the count and lookup below run on it.
            statuses.AddRange(bof.StatusTransitions.GetHeaders(entity));

            // validate
            if (statuses.Count == 0 || !IsStatusAvailable(statuses, statusTo))
                throw new Exception("Cannot change the status to the given status");

            return true;
        }

        /// <summary>
        /// Same two checks as the entity overload, but transitions are looked up by from-status,
        /// life cycle and life-cycle version.
        /// </summary>
        internal bool ValidateStatus(IEventAwareObjectFactory bof, decimal statusFrom, decimal lifeCycle, decimal lifeCycleVersion, decimal statusTo)
        {
            if (statusFrom == statusTo)
                throw new Exception("The entity's status and the given status are the same");

            // lifeCycleVersion is already a decimal, so the conversion passes it through
            // unchanged.
            var statuses = bof.StatusTransitions.GetHeaders(statusFrom, lifeCycle, System.Convert.ToDecimal(lifeCycleVersion)).ToList();

            // validate
            if (statuses.Count == 0 || !IsStatusAvailable(statuses, statusTo))
                throw new Exception("Cannot change the status to the given status");

            return true;
        }

        /// <summary>
        /// True when any transition's StatusTo equals the target; an empty list gives false.
        /// </summary>
        private bool IsStatusAvailable(List<StatusTransitionDTO> statuses, decimal statusTo)
        {
            if (statuses.FirstOrDefault(x => x.StatusTo == statusTo) == null)
                return false;
            return true;
        }
    }
}
