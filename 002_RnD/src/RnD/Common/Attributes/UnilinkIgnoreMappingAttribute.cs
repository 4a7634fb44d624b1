/*
 * Marker attribute with no members, allowed only on properties.
 */
using System;

namespace RnD.Common.Attributes
{
  [AttributeUsage(AttributeTargets.Property)]
  public class UnilinkIgnoreMappingAttribute : Attribute
  {
  }
}
