/*
 * Contract for attributes exposing object and association hierarchy levels as integers.
 */
namespace RnD.Common.Attributes
{
  public interface IDepthLevelAttribute
  {
    int ObjectHierarchy { get; set; }
    int AsossiciationHierarhchy { get; set; }
  }
}
