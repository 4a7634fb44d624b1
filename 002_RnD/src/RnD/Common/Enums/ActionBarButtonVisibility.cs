namespace RnD.Common.Enums
{
    /// <summary>
    /// Enum for active object types ( A object type is active when it is shown in the GUI ) on which the button
    /// will be visible.
    /// </summary>
    public enum ActionBarButtonVisibility
    {
        /// <summary>
        /// Values are implicit and follow declaration order, so inserting or reordering members
        /// shifts every later number.
        /// </summary>
        Everywhere,
        Sample,
        Request,
        Worksheet,
        ParameterGroup,
        Parameter,      // Test
        Method,
        MethodCell,
        Specification,
        Plate,
        PlateDetails,
        PivotTable
    }
}
