/*
 * Groups FWB material edits into updates, additions and removals by unique id; the lists start
 * null.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateFWBMaterialsArgument
    {
        public List<UpdateFWBMaterialArgument> ItemsToUpdate { get; set; }
        public List<AddFWBMaterialArgument> ItemsToAdd { get; set; }
        public List<FWBMaterialIdentifier> ItemsToRemove { get; set; }
    }
}
