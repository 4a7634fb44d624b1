namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity whose changes are synchronised with the user interface.
    /// </summary>
    public interface IUiSynchronizable : IEntity
    {
    }
}
