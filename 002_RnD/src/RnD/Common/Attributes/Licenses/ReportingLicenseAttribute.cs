/*
 * Requires the RnDSuiteReporting license and fails with the NOReportingLicense message; passing
 * false to the constructor skips the method instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class ReportingLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOReportingLicense";
    public ReportingLicenseAttribute() 
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteReporting");
    }

    public ReportingLicenseAttribute(bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
