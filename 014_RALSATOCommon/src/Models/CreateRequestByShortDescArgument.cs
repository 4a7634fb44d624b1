/*
 * Adds a request value and description to the short-description key inherited from
 * ShortDescriptionArgument.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class CreateRequestByShortDescArgument : ShortDescriptionArgument
    {
        public string RQ_VALUE { get; set; }
        public string DESCRIPTION { get; set; }
    }
}
