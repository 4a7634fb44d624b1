using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines the types of business object history keys.
    /// </summary>
    public enum HistoryKeys
    {
        /// <summary>
        /// The description holds the stored key name; the member name is not what gets stored.
        /// </summary>
        [Description("EV_SEQ")]
        EventSequence,
        [Description("TR_SEQ")]
        TransactionSequence,
    }

}
