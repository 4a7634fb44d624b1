// Stand-in for PostSharp (not served): the multicast attribute, kept as data only.
using System;

namespace PostSharp.Extensibility
{
    [Flags]
    public enum MulticastTargets
    {
        Method = 1,
        Property = 2
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class MulticastAttributeUsageAttribute : Attribute
    {
        public MulticastAttributeUsageAttribute(MulticastTargets validOn)
        {
            ValidOn = validOn;
        }

        public MulticastTargets ValidOn { get; }
    }

    /// <summary>The kinds of members a multicast attribute is applied to.</summary>
    [Flags]
    public enum MulticastAttributes
    {
        Default = 0,
        UserCode = 1
    }
}
