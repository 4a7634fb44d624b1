namespace RnD.Common.Enums
{
    /// <summary>
    /// Which action the button will trigger, Undefined if the button action
    /// is a custom function.
    /// </summary>
    public enum ButtonStandardAction
    {
        /// <summary>
        /// Undefined
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// Triggers a client side action
        /// </summary>
        TriggerClientSideAction = 1,
        /// <summary>
        /// Triggers a nutritional calculation on the sample
        /// </summary>
        TriggerNutritionalCalculation = 2,

        /// <summary>
        /// Triggers a Component Declaration on the sample
        /// </summary>
        TriggerComponentDeclaration = 3,

        /// <summary>
        /// Generates a Component Label
        /// </summary>
        GenerateComponentLabel = 4,

        /// <summary>
        /// Assigns a test plan to an object
        /// </summary>
        AssignTestPlanToEventAction = 5,

        /// <summary>
        /// Triggers a warning message to be shown
        /// </summary>
        ShowWarning = 6,

        /// <summary>
        /// Triggers an information message to be shown
        /// </summary>
        ShowInfo = 7,

        /// <summary>
        /// Triggers an error message to be shown
        /// </summary>
        ShowError = 8,

        /// <summary>
        /// Showbill of material for the sample
        /// </summary>
        ComponentDeclarationShowBoM = 9
    }
}
