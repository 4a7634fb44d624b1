namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity that can be assigned to a workspace; the workspace lists and searches it by its
    /// descriptions and keeps it by its UNIQUE_ID.
    /// </summary>
    public interface IAssignableToWorkspace : IHasDescriptions, IEntityWithUniqueId
    {
    }
}
