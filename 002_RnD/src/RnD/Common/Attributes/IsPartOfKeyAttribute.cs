/*
 * Attribute carrying a sequence number fixed at construction; having no AttributeUsage, it may be
 * placed on any target.
 */
using System;

namespace RnD.Common.Attributes
{
  public class IsPartOfKeyAttribute : Attribute
  {
    private int mSequence;
    public IsPartOfKeyAttribute(int aSequence)
    {
      mSequence = aSequence;
    }

    public int Sequence
    {
      get { return mSequence; }
    }
  }
}
