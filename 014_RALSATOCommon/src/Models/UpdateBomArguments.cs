/*
 * Groups one BOM edit: header property changes, items to add, items to update and items to remove
 * by item number; every list starts null.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateBomArguments
    {
        public List<UpdatePropertyArgument> HeaderChanges { get; set; }
        public List<BomItemArguments> ItemsToAdd { get; set; }
        public List<UpdateBomItemArgument> ItemsToUpdate { get; set; }
        public List<BomItemIdentifier> ItemsToRemove { get; set; }
    }
}
