/*
 * An update item keyed by the inherited PR_SEQUENCE. Each change names a property and gives its
 * new value, both as strings, whatever type the property has.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateSpecSetArgument : SpecSetIdentifier
    {
        public List<UpdatePropertyArgument> Changes { get; set; }
        public List<AttributeValue> Attributes { get; set; }
    }


    public class UpdatePropertyArgument
    {
        public string PropertyName { get; set; }
        public string NewPropertyValue { get; set; }
    }
}
