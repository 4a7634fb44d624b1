/*
 * Holds the EXFN configuration section name as a constant.
 */
namespace RnD.Common.Configuration;

public static class EXFNConsts
{
  public const string EXFNConfigSection = "EXFN";
}
