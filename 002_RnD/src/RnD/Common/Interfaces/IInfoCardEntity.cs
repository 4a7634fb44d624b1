using RnD.Common.Enums;
using System;
using System.ComponentModel.DataAnnotations;
using System.Linq;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// InfoCard with lifecycle; IS_PROTECTED and HIDDEN are three-state, MANUALLY_ADDED and LOG_HS
    /// may be null.
    /// </summary>
    public interface IInfoCardEntity : IEntityWithLifecycle
    {
       /// <summary>
        /// The description of the entity
        /// </summary>
        string DESCRIPTION { get; set; }

        /// <summary>
        /// The default title of the entity
        /// </summary>
        string DSP_TITLE { get; set; }

        /// <summary>
        /// The short description of the entity
        /// </summary>
        string IC_SHORT_DESC { get; set; }

        /// <summary>
        /// The width of the InfoCard on the X axis
        /// </summary>
        decimal WINSIZE_X { get; set; }

        /// <summary>
        /// The height of the InfoCard on the Y axis
        /// </summary>
        decimal WINSIZE_Y { get; set; }

        /// <summary>
        /// The Execution Start date
        /// </summary>
        DateTimeOffset? EXEC_START_DATE { get; set; }

        /// <summary>
        /// The Execution End date
        /// </summary>
        DateTimeOffset? EXEC_END_DATE { get; set; }

        /// <summary>
        /// Indicates whether this InfoCard is protected from modification
        /// </summary>
        ThreeState IS_PROTECTED { get; set; }

        /// <summary>
        /// The hidden property of the UpperPart entity
        /// </summary>
        ThreeState HIDDEN { get; set; }

        /// <summary>
        /// Indicates whether this InfoCard has special CSS properties - custom class name or inline style
        /// </summary>
        string IC_CLASS { get; set; }

        /// <summary>
        /// Indicates whether the information card is manually added
        /// </summary>
        NullableBool MANUALLY_ADDED { get; set; }

        /// <summary>
        /// Denotes whether history should be enabled on InfoFields bound to this InfoCard
        /// </summary>
        NullableBool LOG_HS { get; set; }
    }
}
