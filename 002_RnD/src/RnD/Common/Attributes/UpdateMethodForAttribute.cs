/*
 * Attribute holding a Type, set by its constructor, in a public writable field.
 */
using System;

namespace RnD.Common.Attributes
{
  public class UpdateMethodForAttribute : Attribute
  {
    public Type Type;

    public UpdateMethodForAttribute(Type aType)
    {
      this.Type = aType;
    }
  }
}
