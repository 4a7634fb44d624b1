/*
 * Requires the RnDSuiteCharts license and fails with the NOChartLicense message; passing false
 * skips the method instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class ChartLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOChartLicense";
    public ChartLicenseAttribute() 
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteCharts");
    }

    public ChartLicenseAttribute(bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
