/*
 * Turns an exploded BOM item into a tree node: Items holds child nodes of the same type, and each
 * node also carries its level, path, formatted quantity, recursion flag, image link and any
 * explosion error.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class BomExplosionResultArgument : BomExplosionItemArgument
    {
        public List<BomExplosionResultArgument> Items { get; set; }
        public decimal BomLevel { get; set; }
        public string StringQuantity { get; set; }
        public string QuantityFormat { get; set; }
        public string Path { get; set; }
        public bool IsRecursive { get; set; }
        public string ImageLink { get; set; }
        public string ExplosionError { get; set; }
    }
}
