/*
 * RequestResponse returns RQ and RQ_VALUE. Under validation, [Required] rejects a SHORT_DESC that
 * is null, empty or only whitespace.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class RequestResponse
    {
        public decimal RQ { get; set; }
        public string RQ_VALUE { get; set; }
    }

    public class ShortDescriptionArgument
    {
        [Required]
        public string SHORT_DESC { get; set; }
    }
}
