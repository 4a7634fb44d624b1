/*
 * Targets an FWB material by UNIQUE_ID with a list of property changes.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateFWBMaterialArgument : FWBMaterialIdentifier
    {
        public List<UpdatePropertyArgument> Changes { get; set; }
    }
}
