using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// InfoField placed on an InfoCard; II is version-independent, while IE_VERSION pins the
    /// version at creation.
    /// </summary>
    public interface IInfoFieldEntity : IEntityWithLifecycle
    {
        /// <summary>
        /// The configurational unique version independent identifier of the InfoField
        /// </summary>
        decimal II { get; set; }

        /// <summary>
        /// The version number of the parent InfoField assigned at the moment of creation
        /// for InfoCardItems (association entity)
        /// </summary>
        decimal? IE_VERSION { get; set; }

        /// <summary>
        /// The short description of the InfoFiekd
        /// </summary>
        string II_SHORT_DESC { get; set; }

        /// <summary>
        /// Identifier of the InfoCard that holds this InfoField.
        /// </summary>
        decimal IC { get; set; }

        /// <summary>
        /// Horizontal position of the InfoField on its InfoCard.
        /// </summary>
        decimal POS_X { get; set; }

        /// <summary>
        /// Vertical position of the InfoField on its InfoCard.
        /// </summary>
        decimal POS_Y { get; set; }

        /// <summary>
        /// Denotes whether history should be enabled on the current record
        /// </summary>
        NullableBool LOG_HS { get; set; }

        /// <summary>
        /// Denotes whether the current record is protected
        /// </summary>
        ThreeState IS_PROTECTED { get; set; }

        /// <summary>
        /// Denotes whether the current record is hidden
        /// </summary>
        ThreeState HIDDEN { get; set; }

        /// <summary>
        /// The value of the InfoField
        /// </summary>
        string IIVALUE { get; set; }

        /// <summary>
        /// The numeric value of the InfoField
        /// </summary>
        double? IIVALUEF { get; set; }

        /// <summary>
        /// Denotes whether the current record has special CSS style configuration wiht either custom class name or inline style definition
        /// </summary>
        string II_CLASS { get; set; }

        /// <summary>
        /// The length of the InfoField
        /// </summary>
        decimal DSP_LEN { get; set; }

        /// <summary>
        /// The number of rows used for multiline text box input
        /// </summary>
        decimal DSP_ROWS { get; set; }

        /// <summary>
        /// The title of the InfoField
        /// </summary>
        string DSP_TITLE { get; set; }

        /// <summary>
        /// The InfoField treatment
        /// </summary>
        DisplayType DSP_TP { get; set; }

        /// <summary>
        /// Denotes whether the input to the current InfoField is mandatory
        /// </summary>
        ThreeState MANDATORY { get; set; }

        /// <summary>
        /// The lookup pointer to a List of Values
        /// </summary>
        LookUpPtrIE LOOK_UP_PTR_IE { get; set; }
    }
}
