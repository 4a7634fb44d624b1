namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Entity that can be assigned to a workspace; the workspace lists and searches it by its
    /// descriptions.
    /// </summary>
    public interface IAssignableToWorkspace : IHasDescriptions
    {
    }
}
