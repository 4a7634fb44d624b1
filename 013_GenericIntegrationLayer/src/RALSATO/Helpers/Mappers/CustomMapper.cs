/*
 * Copies status-transition DTOs into NextStatus models, field by field. The list overload maps
 * each DTO through the single-item mapper and keeps the input order.
 */
namespace RALSATO.Helpers.Mappers
{
    using System.Collections.Generic;
    using RnD.BusinessLayer.Interfaces.Model;
    using RALSATO.Models;

    public class CustomMapper
    {
        public static NextStatus MapStatusTransitionDtoToNextStatus(StatusTransitionDTO dto)
        {
            return new NextStatus
            {
                CommentRequired = dto.CommentRequired,
                LifeCycleDescription = dto.LifeCycleDescription,
                LifeCycleID = dto.LifeCycleID,
                LifeCycleVersion = dto.LifeCycleVersion,
                StatusFrom = dto.StatusFrom,
                StatusTo = dto.StatusTo,
                StatusToClass = dto.StatusToClass,
                StatusToColor = dto.StatusToColor,
                StatusToName = dto.StatusToName,
                StatusToSsStyle1 = dto.StatusToSsStyle1,
                StatusToSsStyle2 = dto.StatusToSsStyle2
            };
        }

        public static List<NextStatus> MapStatusTransitionDtosToNextStatuses(List<StatusTransitionDTO> dtos)
        {
            var result = new List<NextStatus>();
            // A null list throws when the loop starts. A null element throws inside the single
            // mapper, because that mapper reads the DTO's fields directly.
            foreach (var item in dtos)
            {
                var nextStatus = MapStatusTransitionDtoToNextStatus(item);

                if (nextStatus != null)
                {
                    result.Add(nextStatus);
                }
            }

            return result;
        }
    }
}
