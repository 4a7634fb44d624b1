/*
 * Class-level attribute holding one name, given at construction and exposed read-only through
 * Name.
 */
using System;

namespace RnD.Common.Attributes
{
  [AttributeUsage(AttributeTargets.Class)]
  public class HasUpshotModel : System.Attribute
  {
    private readonly string mName;
    public HasUpshotModel(string aName)
    {
      mName = aName;
    }

    public string Name
    {
      get { return mName; }
    }
  }
}
