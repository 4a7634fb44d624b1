using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// The document object type.
    /// </summary>
    public enum DocumentType
    {
        /// <summary>
        /// Generic document type records.
        /// </summary>
        [Description("Records")]
        Records = 1,

        /// <summary>
        /// Generic document type results.
        /// </summary>
        [Description("Results")]
        Results = 2,

        /// <summary>
        /// Generic document type SOP (Standard Operating Procedure).
        /// </summary>
        [Description("SOP")]
        SOP = 3,

        /// <summary>
        /// Generic document type competence.
        /// </summary>
        [Description("Competence")]
        Competence = 4,

        /// <summary>
        /// Any class in the application that implements a <see cref="RnD.Common.Ifaces.Documents.IDocumentObject"/>.
        /// </summary>
        [Description("DocumentObject")]
        DocumentObject = 5,

        /// <summary>
        /// The general document type the integration web service (013) files documents under.
        /// </summary>
        [Description("General")]
        General = 6
    }
}
