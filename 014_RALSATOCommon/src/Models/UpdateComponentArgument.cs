/*
 * Targets a component by the inherited UNIQUE_ID with property changes, attribute values and an
 * allergen add/remove set.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateComponentArgument : ComponentIdentifier
    {
        public List<UpdatePropertyArgument> Changes { get; set; }
        public List<AttributeValue> Attributes { get; set; }
        public AllergenUpdate Allergens { get; set; }
    }
}
