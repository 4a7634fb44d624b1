/*
 * Requires the RnDSuiteSpecificationManagement license and fails with the
 * NOSpecificationManagementLicense message; passing false to the constructor skips the method
 * instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class SpecificationManagementLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOSpecificationManagementLicense";
    public SpecificationManagementLicenseAttribute() 
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteSpecificationManagement");
    }

    public SpecificationManagementLicenseAttribute(bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
