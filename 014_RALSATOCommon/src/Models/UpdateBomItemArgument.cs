/*
 * Targets a BOM item by the inherited ITEM_NUMBER with property changes and attribute values to
 * apply.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateBomItemArgument : BomItemIdentifier
    {
        public List<UpdatePropertyArgument> Changes { get; set; }
        public List<AttributeValue> Attributes { get; set; }
    }
}
