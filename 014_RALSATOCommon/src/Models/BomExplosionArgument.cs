/*
 * Adds an optional explosion date and base quantity to the BomExplosionInput fields.
 */
using System;

namespace RALSATO.Common.Models
{
    public class BomExplosionArgument : BomExplosionInput
    {
        public DateTime? ExplosionDate { get; set; }
        public decimal? BaseQuantity { get; set; }
    }
}
