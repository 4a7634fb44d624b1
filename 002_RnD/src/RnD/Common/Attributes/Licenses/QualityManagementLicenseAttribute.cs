/*
 * Requires the RnDSuiteQualityManagement license and fails with the NOQualityManagementLicense
 * message; passing false to the constructor skips the method instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class QualityManagementLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOQualityManagementLicense";
    public QualityManagementLicenseAttribute()
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteQualityManagement");
    }

    public QualityManagementLicenseAttribute(bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
