namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines the type of change done to a collection of Documents in the <see cref="RnD.Client.Logic.Models.Documents.DocumentsViewModel"/>
    /// </summary>
    public enum DocumentsWhatType
    {
        /// <summary>
        /// Documents are added
        /// </summary>
        DocumentsAdded,
        /// <summary>
        /// Documents are removed
        /// </summary>
        DocumentsRemoved,
        /// <summary>
        /// Documents are updated
        /// </summary>
        DocumentsUpdated
    }
}
