using System;
using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines types of layout columns.
    /// </summary>
    public enum LayoutColumnType
    {
        /// <summary>
        /// Each description is the stored view-type code; Undefined is zero with an empty code.
        /// </summary>
        [Description("")]
        Undefined,
        [Description("STDPROP_VTP")]
        StandardProperty,
        [Description("STDPROP_UOM")]
        StandardPropertyUom,
        [Description("RQ_VTP")]
        Request,
        [Description("SC_VTP")]
        Sample,
        [Description("AU_VTP")]
        Attribute,
        [Description("DA_VTP")]
        DynamicAttribute,
        [Description("LO_VTP")]
        Location,
        [Description("WELL_VTP")]
        Well,
        [Description("CELLS_VTP")]
        Cell,
        [Description("IE_VTP")]
        InfoField,
        [Description("CALL_VTP")]
        Call,
        [Description("BUTTON_VTP")]
        Button,
        [Description("PLANT_VTP")]
        Plant,
        /// <summary>
        /// The three spec-set members differ only by letter; their codes must stay distinct and in
        /// step with the names.
        /// </summary>
        [Description("SPECSETA_VTP")]
        SpecSetA,
        [Description("SPECSETB_VTP")]
        SpecSetB,
        [Description("SPECSETC_VTP")]
        SpecSetC,
        /// <summary>
        /// The FM codes belong to formulation columns; calculated and contributed quantities have
        /// their own codes.
        /// </summary>
        [Description("FMAU_VTP")]
        FormulationAttribute,
        [Description("FMBOMAU_VTP")]
        FormulationBoMAttribute,
        [Description("FMPAR_VTP")]
        FormulationParameterQuantity,
        [Description("FMCON_VTP")]
        FormulationParameterContributedQuantity,
        [Description("FMCPA_VTP")]
        CalculatedParameterQuantity,
        [Description("FMCPS_VTP")]
        CalculatedParameterValueS,
        [Description("FMPC_VTP")]
        FormulationPrice,
        [Description("FMCONPC_VTP")]
        FormulationContributedPrice,
        [Description("MA_VTP")]
        Material,
        /// <summary>
        /// Same code as LayoutAttributes.Material, so both enums resolve this code to the
        /// material-attribute kind.
        /// </summary>
        [Description("MAAU_VTP")]
        MaterialAttribute,
        /// <summary>
        /// A specification limit value; the column id selector names the spec set (a, b or c).
        /// </summary>
        [Description("SPEC_VTP")]
        Specification,
        /// <summary>
        /// A parameter's value.
        /// </summary>
        [Description("PA_VTP")]
        Parameter,
        /// <summary>
        /// Column types the layout details and the layout helper name that no code above stands
        /// for; each one's code is its name.
        /// </summary>
        ButtonProperties,
        DropdownFromSubstitution,
        DropdownFromFormulas,
        DropdownFromParameter,
        DropdownListProperties,
        Title,
        SubmittedMethodJoinCalculatedFormulaResultValue,
        CalculatedValuesByMethodCustomProcedure,
        ParameterGroupInfoFieldValue,
        SampleWellInfoFieldValue,
        WorkOrderInfoFieldValue,
        LmsAnnotation,
        /// <summary>
        /// An attribute column whose values can be added and updated in the grid.
        /// </summary>
        AttributeAddUpdate,
        /// <summary>
        /// Formulation workbench (009) and frame (020) column types; no caller shows their view-type codes, so the codes are the names.
        /// </summary>
        [Description("ParameterName")] ParameterName,
        [Description("ParameterMu")] ParameterMu,
        [Description("AttributeMu")] AttributeMu,
        [Description("PriceColumn")] PriceColumn,
        [Description("PriceMu")] PriceMu,
        [Description("CalculatedParameterMu")] CalculatedParameterMu,
        [Description("CalculatedParameterMinDefValue")] CalculatedParameterMinDefValue,
        [Description("CalculatedParameterMaxDefValue")] CalculatedParameterMaxDefValue,
        [Description("CalculatedParameterRange")] CalculatedParameterRange,
        [Description("ComponentQuantity")] ComponentQuantity,
        [Description("ComponentAttribute")] ComponentAttribute,
        [Description("TrueRescaledQuantity")] TrueRescaledQuantity,
        [Description("RescaledRelativeQuantity")] RescaledRelativeQuantity,
        [Description("ComponentContributedQuantity")] ComponentContributedQuantity,
        [Description("FormulationInitialParameter")] FormulationInitialParameter,
        [Description("InputContentParameter")] InputContentParameter,
        [Description("PriceUnit")] PriceUnit,
        [Description("DbColumn")] DbColumn,
        [Description("LayoutColumn")] LayoutColumn,
        [Description("Response")] Response
    }
}
