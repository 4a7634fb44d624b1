/*
 * Requires the RnDSuiteGMP license and fails with the NOGMPLicense message; passing false to the
 * constructor skips the method instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class GMPLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOGMPLicense";
    public GMPLicenseAttribute() 
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteGMP");
    }

    public GMPLicenseAttribute(bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
