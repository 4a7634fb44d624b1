/*
 * Adds a request value and description to the inherited ID, which must be present and at least 1.
 */
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class CreateRequestByIdArgument : EntityKeyArgument
    {
        public string RQ_VALUE { get; set; }
        public string DESCRIPTION { get; set; }
    }
}
