/*
 * Property attribute with a first index, an optional second index and a default flag; -1 marks an
 * absent second index.
 */
using System;

namespace RnD.Common.Attributes
{
  [AttributeUsage(AttributeTargets.Property)]
  public class KeyForOrderAttribute : Attribute
  {
    private readonly int mFirstIndex;
    private readonly int mSecondIndex;
    private readonly bool mDefault;

    public KeyForOrderAttribute(int aIndex, bool aDefault = false)
    {
      mDefault = aDefault;
      mFirstIndex = aIndex;
      mSecondIndex = -1;
    }

    public KeyForOrderAttribute(int aDefaultIndex, int aAlwaysIndex)
    {
      mDefault = true;
      mFirstIndex = aDefaultIndex;
      mSecondIndex = aAlwaysIndex;
    }

    /// <summary>
    /// Example: with (3, 7), Index(true) is 3 and Index(false) is 7; with (3) both give 3.
    /// </summary>
    public int Index(bool aDefault)
    {
      return aDefault || mSecondIndex <= -1 ? mFirstIndex : mSecondIndex;
    }

    /// <summary>
    /// A default attribute that has a second index fits every scope. A default one without a second
    /// index fits only when aScope is true, and a non-default one only when aScope is false.
    /// </summary>
    public bool IsForScope(bool aScope)
    {
      return mDefault ? mSecondIndex > -1 | aScope : !aScope;
    }

    /// <summary>
    /// Returns false only when aDefault is false and the attribute is default with no second index.
    /// </summary>
    public bool CheckForDefault(bool aDefault)
    {
      return aDefault || !mDefault || mSecondIndex > -1;
    }
  }
}
