/*
 * Marker attribute with no members, usable on properties only.
 */
using System;

namespace RnD.Common.Attributes
{
  [AttributeUsage(AttributeTargets.Property)]
  public class ParentVersionAttribute : Attribute
  {
  }
}
