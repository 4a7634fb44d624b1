/*
 * Lists the status transitions available for an entity by asking the factory's StatusTransitions
 * for headers. Entities that are not IStatusChangingEntity get an empty list, never null.
 */
using System.Collections.Generic;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Common.Interfaces;
using RnD.Common.Model;
using RnD.Model;

namespace RALSATO.Common.Operations
{
    public class NextAvailableStatuses
    {
        public List<StatusTransitionDTO> GetNextAvailableStatuses(IEventAwareObjectFactory bof, IEntity entity)
        {
            var outputs = new List<StatusTransitionDTO>();
            // The pattern match both tests the entity and hands GetHeaders the typed reference.
            if (entity is IStatusChangingEntity entityWithStatus)
            {
                outputs.AddRange(bof.StatusTransitions.GetHeaders(entityWithStatus));
            }
            
            return outputs;
        }
    }
    
}
