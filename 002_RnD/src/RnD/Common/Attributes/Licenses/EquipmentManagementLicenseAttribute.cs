/*
 * Requires the RnDSuiteEqMgt license; a denied call throws with the NOChartLicense message, unless
 * constructed with false, which skips the method instead.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  public class EquipmentManagementLicenseAttribute : BaseLicenseAttribute
  {
    private const string EX_MSG = @"NOChartLicense";
    public EquipmentManagementLicenseAttribute() 
    {
      ExceptionMessage = EX_MSG;
      License.Add(@"RnDSuiteEqMgt");
    }

    public EquipmentManagementLicenseAttribute(bool ThrowEx)
      : this()
    {
      ThrowException = ThrowEx;
    }
  }
}
