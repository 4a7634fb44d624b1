/*
 * Adds a sample value and description to the inherited ID, which must be present and at least 1.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class CreateSampleByIdArgument : EntityKeyArgument
    {
        public string SC_VALUE { get; set; }
        public string DESCRIPTION { get; set; }
    }
}
