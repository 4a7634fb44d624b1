namespace RnD.Common.Enums
{
    /// <summary>
    /// Specifies where the custom button is located in the GUI
    /// </summary>
    public enum ActionBarButtonLocation
    {
        /// <summary>
        /// On the left
        /// </summary>
        Left,
        /// <summary>
        /// On the right
        /// </summary>
        Right
    }
}
