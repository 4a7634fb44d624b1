using RnD.Common.History;
using System;
using System.ComponentModel.DataAnnotations;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Both execution dates are nullable and may be unset independently.
    /// </summary>
    public interface IEntityWithExecDates : IEntity
    {
        /// <summary>
        /// The Execution Start date
        /// </summary>
        DateTimeOffset? EXEC_START_DATE { get; set; }

        /// <summary>
        /// The Execution End date
        /// </summary>
        DateTimeOffset? EXEC_END_DATE { get; set; }
    }
}
