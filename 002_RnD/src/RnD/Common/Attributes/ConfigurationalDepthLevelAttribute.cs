/*
 * Attribute implementing IDepthLevelAttribute that records an object hierarchy level and an
 * association hierarchy level; the constructor takes the object level first, and both stay
 * writable.
 */
namespace RnD.Common.Attributes
{
  public class ConfigurationalDepthLevelAttribute : System.Attribute, IDepthLevelAttribute
  {
    public int AsossiciationHierarhchy { get; set; }

    public int ObjectHierarchy { get; set; }

    public ConfigurationalDepthLevelAttribute(int aObjectHierarchy, int aAsossiciationHierarhchy)
    {
      ObjectHierarchy = aObjectHierarchy;
      AsossiciationHierarhchy = aAsossiciationHierarhchy;
    }
  }
}
