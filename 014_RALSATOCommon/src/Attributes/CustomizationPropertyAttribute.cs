/*
 * Declares an attribute with a settable Name string, placed on model properties.
 */
using System;

namespace RALSATO.Common.Attributes
{
    public class CustomizationPropertyAttribute : Attribute
    {
        public string Name { get; set; }
    }
}
