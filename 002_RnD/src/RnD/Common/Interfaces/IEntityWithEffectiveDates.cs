using RnD.Common.History;
using System;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Both dates are nullable, so either end of the validity range may be open.
    /// </summary>
    public interface IEntityWithEffectiveDates : IEntity
    {
        /// <summary>
        /// The Effective from date
        /// </summary>
        DateTimeOffset? EFFECTIVE_FROM { get; set; }

        /// <summary>
        /// The Effective till date
        /// </summary>
        DateTimeOffset? EFFECTIVE_TILL { get; set; }
    }

}
