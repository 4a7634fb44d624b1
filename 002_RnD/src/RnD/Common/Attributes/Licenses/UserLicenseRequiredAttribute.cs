/*
 * PostSharp aspect that asks the session's user license authorization to grant a license for the
 * given application before a method runs. If TryGrantUserLicense refuses, the method is skipped
 * silently and returns its default value, with no exception. Static methods, special-name members
 * and instances that are not ISessionObject run without any check.
 */
using System;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Enums;
using RnD.Common.Interfaces;
using System.Reflection;

namespace RnD.Common.Attributes.Licenses;

[MulticastAttributeUsage(MulticastTargets.Method)]
[Serializable]
public class UserLicenseRequiredAttribute : OnMethodBoundaryAspect
{
  private FunctionalAccessRights.APPLIC mApplication;

  public UserLicenseRequiredAttribute(FunctionalAccessRights.APPLIC aApplication)
  {
    mApplication = aApplication;
  }

  public override bool CompileTimeValidate(MethodBase method)
  {
    return !method.IsSpecialName && base.CompileTimeValidate(method);
  }

  public override void OnEntry(MethodExecutionArgs args)
  {
    if (args.Instance == null)
    {
      return;
    }
    var session = args.Instance as ISessionObject;
    if (session != null && !session.UserLicenseAuthorization.TryGrantUserLicense(mApplication))
    {
      args.FlowBehavior = FlowBehavior.Return;
    }
  }
}
