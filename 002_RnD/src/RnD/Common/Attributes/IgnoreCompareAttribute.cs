/*
 * Marker attribute with no members and no AttributeUsage, so any target is allowed.
 */
namespace RnD.Common.Attributes
{
  public class IgnoreCompareAttribute : System.Attribute
  {
  }
}
