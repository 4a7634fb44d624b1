/*
 * Marker attribute with no members, restricted to properties.
 */
using System;

namespace RnD.Common.Attributes
{
  [AttributeUsage(AttributeTargets.Property)]
  public class PreventCustomExportAttribute : Attribute
  {
  }
}
