// Stand-in for PostSharp (not served): the contract attribute of PostSharp.Patterns.Contracts that
// the code uses, kept as a marker only. Nothing is woven, so no argument is checked through it.
using System;

namespace PostSharp.Patterns.Contracts
{
    [AttributeUsage(AttributeTargets.Parameter | AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.ReturnValue)]
    public class RequiredAttribute : Attribute
    {
    }

    /// <summary>Marks a parameter, property or field that must not be null. Not checked: nothing is woven.</summary>
    [AttributeUsage(AttributeTargets.Parameter | AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.ReturnValue)]
    public class NotNullAttribute : Attribute
    {
    }
}
