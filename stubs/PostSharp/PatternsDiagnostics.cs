// Stand-in for PostSharp (not served): the logging attribute of PostSharp.Patterns.Diagnostics,
// kept as a marker only. Nothing is woven, so nothing is logged through it.
using System;

namespace PostSharp.Patterns.Diagnostics
{
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public class LogAttribute : Attribute
    {
        /// <summary>Excludes the marked member from a log attribute set on its type.</summary>
        public bool AttributeExclude { get; set; }

        /// <summary>The members the attribute is multicast to.</summary>
        public PostSharp.Extensibility.MulticastAttributes AttributeTargetMemberAttributes { get; set; }

        /// <summary>The types the attribute is multicast to (a wildcard pattern).</summary>
        public string AttributeTargetTypes { get; set; }
    }
}
