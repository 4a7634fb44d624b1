/*
 * Marker attribute with no members and no AttributeUsage restriction.
 */
using System;


namespace RnD.Common.Attributes
{
  public class UserNameAttribute : Attribute
  {
  }
}
