/*
 * Adds a sample value and description to the short-description key inherited from
 * ShortDescriptionArgument.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class CreateSampleByShortDescArgument : ShortDescriptionArgument
    {
        public string SC_VALUE { get; set; }
        public string DESCRIPTION { get; set; }
    }
}
