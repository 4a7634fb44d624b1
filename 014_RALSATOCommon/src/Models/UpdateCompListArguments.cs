/*
 * Groups one component-list edit into components to add, to update and to remove by unique id;
 * each list starts null.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateCompListArguments
    {
        public List<ComponentAddArguments> ItemsToAdd { get; set; }
        public List<UpdateComponentArgument> ItemsToUpdate { get; set; }
        public List<ComponentIdentifier> ItemsToRemove { get; set; }
    }
}
