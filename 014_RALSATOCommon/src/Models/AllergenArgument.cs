/*
 * Names one allergen by its short description string only.
 */
using System;

namespace RALSATO.Common.Models
{
    public class AllergenArgument
    {
        public String SHORT_DESC { get; set; }
    }
}
