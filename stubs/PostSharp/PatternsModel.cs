// Stand-in for PostSharp (not served): the attribute of PostSharp.Patterns.Model that the code
// uses, kept as a marker only. Nothing is woven.
using System;

namespace PostSharp.Patterns.Model
{
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public class IgnoreAutoChangeNotificationAttribute : Attribute
    {
    }
}
