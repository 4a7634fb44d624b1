/*
 * Holds the RnD configuration section name as a constant.
 */
namespace RnD.Common.Configuration
{
  public static class Consts
  {
    public const string RnDSuiteConfigSection = @"RnD";
  }
}
