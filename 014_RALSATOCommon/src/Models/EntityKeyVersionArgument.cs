/*
 * Adds a VERSION to the inherited ID, held to the same rules: present and at least 1.
 */
using LorriVio.RALSATO.Common.ValidationAttributes;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class EntityKeyVersionArgument : EntityKeyArgument
    {
        [Required, MinValue(nameof(VERSION), 1)]
        public decimal? VERSION { get; set; }
    }
}
