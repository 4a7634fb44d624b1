/*
 * Requires the RnDSuiteGSM license and fails with the NOGSMLicense message; passing false skips
 * the method instead of throwing.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class GSMLicenseAttribute : BaseLicenseAttribute
  {
    private const String EX_MSG = @"NOGSMLicense";

    public GSMLicenseAttribute()
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteGSM");
    }

    public GSMLicenseAttribute(bool ThrowEx) : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
