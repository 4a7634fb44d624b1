namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Denotes a DTO containing an Id property
    /// </summary>
    public interface IHasId : IBaseDTO
    {
        /// <summary>
        /// The unique identifier
        /// </summary>
        decimal? ID { get; set; }
    }
}
