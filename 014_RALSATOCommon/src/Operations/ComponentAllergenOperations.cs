/*
 * Edits a component's allergen list in place, which the caller supplies and owns. Removals,
 * matched by short description, run first, and then additions are loaded from the factory's
 * Allergen service. Nothing is saved here; the caller must persist the changed list. Because
 * removal comes first, one update can remove an allergen and add it back without failing the
 * duplicate check.
 */
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Belmebex.Model;
using System;
using System.Collections.Generic;
using System.Linq;

namespace RALSATO.Common.Operations
{
    public class ComponentAllergenOperations
    {
        public void UpdateAllergens(IEventAwareObjectFactory uow, List<AllergenDTO> allergens, AllergenUpdate arguments, ComponentFullDTO component)
        {
            if (arguments != null)
            {
                if (arguments.AllergensToRemove != null && arguments.AllergensToRemove.Any())
                {
                    // Every assigned allergen whose ShortDescription matches any requested
                    // SHORT_DESC is removed. Names that are not assigned are ignored without
                    // error.
                    allergens.RemoveAll(x => arguments.AllergensToRemove.Any(y => y.SHORT_DESC == x.ShortDescription));
                }

                if (arguments.AllergensToAdd != null && arguments.AllergensToAdd.Any())
                {
                    AddAllergen(uow, allergens, arguments.AllergensToAdd, component);
                }
            }
        }

        public void AddAllergen(IEventAwareObjectFactory uow, List<AllergenDTO> allergens, List<AllergenArgument> arguments, ComponentFullDTO component)
        {
            if (arguments != null)
            {
                foreach (var allergen in arguments)
                {
                    AllergenDTO allergenDTO = (uow).Belmebex.Allergen.GetFull(allergen.SHORT_DESC);
                    AllergenDTO existingAllergenDTO = allergens.FirstOrDefault(x => x.ShortDescription == allergen.SHORT_DESC);
                    // An allergen that cannot be found, or is already in the list, stops the loop
                    // with an exception, and allergens added earlier in the same loop stay in the
                    // list. For example, adding [A, B] when B is already assigned leaves A added
                    // and then throws for B. A name repeated within the arguments also throws on
                    // its second occurrence.
                    if (allergenDTO != null && existingAllergenDTO == null)
                    {
                        allergens.Add(allergenDTO);
                    }
                    else
                    {
                        throw new Exception($"The Allergen {allergen.SHORT_DESC} does not exist or is already assigned to the component {component.ShortDescription}");
                    }
                }
                
            }
        }
    }
}
