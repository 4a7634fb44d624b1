/*
 * Identifies a component by UNIQUE_ID; UpdateComponentArgument inherits it to name its target.
 */
namespace RALSATO.Common.Models
{
    public class ComponentIdentifier
    {
        public decimal UNIQUE_ID { get; set; }
    }
}
