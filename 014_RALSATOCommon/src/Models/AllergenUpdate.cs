/*
 * Pairs a list of allergens to add with a list to remove; no constructor sets them, so either may
 * be null.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class AllergenUpdate
    {
        public List<AllergenArgument> AllergensToAdd { get; set; }
        public List<AllergenArgument> AllergensToRemove { get; set; }
    }
}
