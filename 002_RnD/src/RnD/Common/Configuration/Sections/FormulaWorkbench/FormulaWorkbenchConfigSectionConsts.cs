/*
 * String constants naming the formulaWorkbench configuration section, its calculations entry and
 * the old parameter calculation setting.
 */
namespace RnD.Common.Configuration.Sections.FormulaWorkbench
{
  public static class FormulaWorkbenchConfigSectionConsts
  {
    public const string FormulaWorkbenchConfigSection = @"formulaWorkbench";
    public const string Calculations = @"calculations";
    public const string UseOldCalculationMethodForParameters = @"useOldCalculationMethodForParameters";
  }
}
