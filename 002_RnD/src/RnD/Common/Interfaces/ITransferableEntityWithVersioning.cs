namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Versioned configuration object that can be transferred between databases.
    /// </summary>
    public interface ITransferableEntityWithVersioning : ITransferableEntity
    {
    }
}
