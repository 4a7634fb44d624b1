/*
 * Keys an entity by a nullable ID that validation requires to be present and at least 1.
 */
using LorriVio.RALSATO.Common.ValidationAttributes;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class EntityKeyArgument
    {
        [Required, MinValue(nameof(ID), 1)]
        public decimal? ID { get; set; }
    }
}
