/*
 * Scheduling data: when the entity was last scheduled, its FrequencyType and its frequency unit as
 * text.
 */
using RnD.Common.Enums;
using System;
using System.ComponentModel.DataAnnotations;

namespace RnD.Common.Interfaces
{
    public interface IPlannableEntity
    {
        DateTimeOffset? LAST_SCHED { get; set; }

        FrequencyType FREQ_TP { get; set; }

        string FREQ_UNIT { get; set; }
    }
}
