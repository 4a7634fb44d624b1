/*
 * Base PostSharp aspect that gates a method on product licenses. Before the method runs, it reads
 * the license flags from the instance, preferring ISessionObject and falling back to IHasLicenses.
 * The call proceeds if any name in License names a property that is true. Otherwise it throws a
 * BusinessException carrying ExceptionMessage, translated when a session is available, or it skips
 * the method. Subclasses fill License and ExceptionMessage in their constructors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using PostSharp.Aspects;
using PostSharp.Extensibility;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;

namespace RnD.Common.Attributes.Licenses
{
  [Serializable]
  [MulticastAttributeUsage(MulticastTargets.Method)]
  public class BaseLicenseAttribute : OnMethodBoundaryAspect
  {
    /// <summary>
    /// Names of bool properties on the licenses object; an empty list denies every call.
    /// </summary>
    protected List<string> License;
    protected string ExceptionMessage;
    protected bool ThrowException = true;
  

    public BaseLicenseAttribute() 
    {
      License = new List<string>();
    }

    /// <summary>
    /// Special-name methods, such as property accessors and constructors, get no aspect.
    /// </summary>
    public override bool CompileTimeValidate(MethodBase method)
    {
      if (method.IsSpecialName)
      {
        return false;
      }
      return base.CompileTimeValidate(method);
    }

    public override void OnEntry(MethodExecutionArgs args)
    {
      // Static methods have no instance and are never checked; instances that are neither a
      // session nor IHasLicenses go unchecked too.
      if (args.Instance == null)
      {
        return;
      }
      var session = args.Instance as ISessionObject;
      if (session != null)
      {
        CheckLicenses(session.Licenses, args, ExceptionMessage, session);
      }
      else
      {
        var instance = args.Instance as IHasLicenses;
        if (instance != null)
        {
          CheckLicenses(instance.Licenses, args, ExceptionMessage);
        }
      }
    }

    private void CheckLicenses(IRnDSuiteLicenses aLicenses, MethodExecutionArgs args, String aExceptionMessage, ISessionObject aSessionObject = null)
    {
      // Each name is resolved by reflection on the runtime type of the licenses object, so it must
      // match a property name exactly, for example RnDSuiteCharts.
      if (License.Any(l => aLicenses.GetType().GetProperty(l).GetValue(aLicenses).Equals(true)))
      {
        return;
      }
      if (ThrowException)
      {
        var ex = aExceptionMessage;
        if (aSessionObject != null)
        {
          ex = aSessionObject.GetTranslatedException(ExceptionMessage);
        }
        throw new BusinessException(ex);
      }
      // With ThrowException false, the method body is skipped and the caller receives the return
      // type's default value.
      args.FlowBehavior = FlowBehavior.Return;
    }
  }
}
