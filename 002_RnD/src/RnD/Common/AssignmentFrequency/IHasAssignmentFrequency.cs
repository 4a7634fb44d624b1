/*
 * Contract for auditable entities with an assignment frequency (type, value, unit, inversion flag)
 * and the last scheduled time, count and value.
 */
using System;
using RnD.Common.Enums;
using RnD.Common.History;

namespace RnD.Common.AssignmentFrequency
{
  public interface IHasAssignmentFrequency : IAuditable, IEntity
  {
    FrequencyType FREQ_TP { get; set; }
    decimal FREQ_VAL { get; set; }
    string FREQ_UNIT { get; set; }
    NullableBool INVERT_FREQ { get; set; }
    DateTimeOffset? LAST_SCHED { get; set; }
    decimal LAST_CNT { get; set; }
    string LAST_VAL { get; set; }
  }
}
