/*
 * Lists documents by id and version; the wrapper starts with an empty list, and each entry carries
 * a DC and VERSION with a minimum of 1.
 */
using LorriVio.RALSATO.Common.ValidationAttributes;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class ExistingDocumentsArguments
    {
        /// <summary>
        /// Empty rather than null, so entries can be appended straight away.
        /// </summary>
        public ExistingDocumentsArguments()
        {
            Documents = new List<DocumentArguments>();
        }

        public List<DocumentArguments> Documents { get; set; }
    }

    public class DocumentArguments
    {
        /// <summary>
        /// Leaves DC and VERSION at 0 until they are set.
        /// </summary>
        public DocumentArguments() { }
        public DocumentArguments(decimal id, decimal version)
        {
            DC = id;
            VERSION = version;
        }

        /// <summary>
        /// Required cannot fail on a non-nullable decimal, since it is never null, so a 0 from an
        /// omitted value is left to the minimum check.
        /// </summary>
        [Required, MinValue(nameof(DC), 1)]
        public decimal DC { get; set; }
        [Required, MinValue(nameof(VERSION), 1)]
        public decimal VERSION { get; set; }
    }
}
