namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Position as two decimal coordinates.
    /// </summary>
    public interface IHasPosition
    {
        /// <summary>
        /// The position on the X coordinate of the informaion card
        /// </summary>
        decimal PositionX { get; set; }
        /// <summary>
        /// The position on the Y coordinate of the informaion card
        /// </summary>
        decimal PositionY { get; set; }
    }
}
