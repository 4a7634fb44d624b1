namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Orders a DTO below its parent by the parent's id and the node number.
    /// </summary>
    public interface IHasKeyOrder
    {
        /// <summary>
        /// The id of the parent object
        /// </summary>
        decimal? ParentId { get; set; }
        /// <summary>
        /// The node number below the parent
        /// </summary>
        decimal? Node { get; set; }
    }
}
