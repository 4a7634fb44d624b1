namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Versioned configuration object that can be transferred between databases (its VERSION
    /// goes with it).
    /// </summary>
    public interface ITransferableEntityWithVersioning : ITransferableEntity, IConfigurationalEntityWithVersioning
    {
    }
}
