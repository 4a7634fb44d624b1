namespace RnD.Common.Enums
{
    /// <summary>
    /// Describes context of the layout, i.e. specifies on which objects custom function can be assigned
    /// </summary>
    public enum AssignableToLayout
    {
        /// <summary>
        /// Standard property
        /// </summary>
        StandardProperty = 0,
        /// <summary>
        /// Attribute
        /// </summary>
        Attribute = 1,
        /// <summary>
        /// Location
        /// </summary>
        Location = 2,
        /// <summary>
        /// Info field
        /// </summary>
        InfoField = 3,
        /// <summary>
        /// Method Cell
        /// </summary>
        MethodCell = 4,
        /// <summary>
        /// Sample Property
        /// </summary>
        SampleProperty = 5,
        /// <summary>
        /// Method Property
        /// </summary>
        MethodProperty = 6,
        /// <summary>
        /// Button
        /// </summary>
        Button = 7,
        /// <summary>
        /// Plant
        /// </summary>
        Plant = 8,
        /// <summary>
        /// Dynamic attribute
        /// </summary>
        DynamicAttribute = 9,
        /// <summary>
        /// Spec Set A
        /// </summary>
        SpecSetA = 10,
        /// <summary>
        /// Spec Set B
        /// </summary>
        SpecSetB = 11,
        /// <summary>
        /// Spec Set C
        /// </summary>
        SpecSetC = 12,
        /// <summary>
        /// Material Property
        /// </summary>
        MaterialProperty = 13,
        /// <summary>
        /// Material Attribute
        /// </summary>
        MaterialAttribute = 14,
        /// <summary>
        /// Pivot table
        /// </summary>
        PivotTable = 15,
        /// <summary>
        /// Pivot table exported as an XLSX layout
        /// </summary>
        PivotTableXLSXLayout = 16
    }
}
