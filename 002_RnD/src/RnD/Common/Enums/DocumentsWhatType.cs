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
        DocumentsUpdated,
        /// <summary>
        /// Kinds of documents of a specification info field (020).
        /// </summary>
        ATTACHEDDOCUMENT,
        ESNOUTPUTDOCUMENTS,
        SIMPLEDOCUMENTS,
        Components,
        SpreadSheets,
        Boms
    }
}
