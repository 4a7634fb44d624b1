/*
 * Maps save fields to text keys held in each member's Description attribute. Every member after
 * Undefined has a lowercase key, and Undefined's key is empty. Members after Undefined take
 * implicit values 1 to 22 in declaration order, so inserting a member in the middle renumbers
 * every member below it.
 */
namespace RnD.Common.Enums
{
    using System.ComponentModel;
    using YAXLib;

    /// <summary>
    /// Undefined is the enum's zero value, and this YAXLib attribute also names it as the enum's
    /// default.
    /// </summary>
    [YAXEnumDefaultValueAttribute(SaveId.Undefined)]
    public enum SaveId
    {
        [Description("")]
        Undefined = 0,

        [Description("description")]
        Description,

        [Description("mt_version")]
        MethodDefinitionVersion,

        [Description("unit")]
        Unit,

        [Description("exec_start_date")]
        ExecutionStartDate,

        [Description("exec_end_date")]
        ExecutionEndDate,

        [Description("executor")]
        Executor,

        [Description("eq")]
        Equipment,

        [Description("eq_version")]
        EquipmentVersion,

        [Description("planned_executor")]
        PlannedExecutor,

        [Description("planned_eq")]
        PlannedEquipment,

        [Description("planned_eq_version")]
        PlannedEquipmentVersion,

        [Description("delay")]
        Delay,

        [Description("delay_unit")]
        DelayUnit,

        [Description("format")]
        Format,

        [Description("accuracy")]
        Accuracy,

        [Description("real_cost")]
        RealCost,

        [Description("real_time")]
        RealTime,

        [Description("sop")]
        Sop,

        [Description("sop_version")]
        SopVersion,

        [Description("plaus_low")]
        PlausLow,

        [Description("plaus_high")]
        PlausHigh,

        /// <summary>
        /// MethodClass is the last member, implicitly 22; the trailing comma lets another member be
        /// appended.
        /// </summary>
        [Description("me_class")]
        MethodClass,
    }
}
