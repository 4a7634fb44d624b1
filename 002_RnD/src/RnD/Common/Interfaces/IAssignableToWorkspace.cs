namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity that can be assigned to a workspace.
    /// </summary>
    public interface IAssignableToWorkspace : IEntity
    {
    }
}
