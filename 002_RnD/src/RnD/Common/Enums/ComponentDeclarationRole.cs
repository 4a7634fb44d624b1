using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enum for specific car declaration gui roles.
    /// </summary>
    public enum ComponentDeclarationRole
    {
        /// <summary>
        /// The component declaration data role.
        /// </summary>
        [Description("Component Declaration Data")]
        ComponentDeclarationData,

        /// <summary>
        /// The component label role.
        /// </summary>
        [Description("Component Label")]
        ComponentLabel,

        /// <summary>
        /// The intermediate components control role.
        /// </summary>
        [Description("Intermediate Components Control")]
        IntermediateComponentsControl,

        /// <summary>
        /// The percent rule control.
        /// </summary>
        [Description("Percent Rule Control")]
        PercentRuleControl,

        /// <summary>
        /// The percent rules data role.
        /// </summary>
        [Description("Percent Rules Data")]
        PercentRulesData,

        /// <summary>
        /// The show allergens control role.
        /// </summary>
        [Description("Show Allergens Control")]
        ShowAllergensControl,

        /// <summary>
        /// The contains statement control role.
        /// </summary>
        [Description("Contains Statement Control")]
        ContainsStatementControl,

        /// <summary>
        /// The show percentages between brackets control role.
        /// </summary>
        [Description("Show Percentages Between Brackets Control")]
        ShowPercentagesBetweenBracketsControl,

        /// <summary>
        /// The show subcomponents control role.
        /// </summary>
        [Description("Show Subcomponents Control")]
        ShowSubcomponentsControl,

        /// <summary>
        /// The enable allergen highlighting control role.
        /// </summary>
        [Description("Enable Allergen Highlighting Control")]
        EnableAllergenHighlightingControl,

        /// <summary>
        /// The language control role.
        /// </summary>
        [Description("Language Control")]
        LanguageControl,

        /// <summary>
        /// The regulation control role.
        /// </summary>
        [Description("Regulation Control")]
        RegulationControl,

        /// <summary>
        /// The show group contents control role.
        /// </summary>
        [Description("Show Group Contents Control")]
        ShowGroupContentsControl,

        /// <summary>
        /// The number of decimals control role.
        /// </summary>
        [Description("Number of Decimals in Label")]
        NumberofDecimalsinLabel,

        /// <summary>
        /// The calculation date control role.
        /// </summary>
        [Description("Calculation Date")]
        CalculationDate,

        /// <summary>
        /// The cross contamination control role.
        /// </summary>
        [Description("Cross Contamination Data")]
        CrossContaminationData,

        /// <summary>
        /// The include cross contaminants control role.
        /// </summary>
        [Description("Include Cross Contaminants Control")]
        IncludeCrossContaminantsControl,

        /// <summary>
        /// The function format control role.
        /// </summary>
        [Description("Function Format Control")]
        FunctionFormatControl,

        /// <summary>
        /// The plant control role.
        /// </summary>
        [Description("Plant Control")]
        PlantControl,

        /// <summary>
        /// The line control role.
        /// </summary>
        [Description("Line Control")]
        LineControl
    }
}
