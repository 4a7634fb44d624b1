/*
 * A component to add: the inherited properties plus its CP and version, an optional parent
 * identifier, and attribute and allergen lists that start null.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class ComponentAddArguments : ComponentProperties
    {
        public decimal CP { get; set; }
        public decimal CP_VERSION { get; set; }
        public decimal? PARENT_IDENTIFIER { get; set; }
        public List<AttributeValue> Attributes { get; set; }
        public List<AllergenArgument> Allergens { get; set; }
    }
}
