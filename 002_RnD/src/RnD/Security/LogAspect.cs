using System;
using LorriVio.Logger;
using PostSharp.Aspects;

namespace RnD.Security
{
    /// <summary>
    /// Logs entry to and exit from the method it marks, on the logger of the method's type.
    /// </summary>
    [Serializable]
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Constructor | AttributeTargets.Class)]
    public class LogAspect : OnMethodBoundaryAspect
    {
        public override void OnEntry(MethodExecutionArgs args)
        {
            LogManager.GetLogger(args.Method.ReflectedType).DebugFormat("Entering {0}.{1}", args.Method.ReflectedType, args.Method.Name);
        }

        public override void OnExit(MethodExecutionArgs args)
        {
            LogManager.GetLogger(args.Method.ReflectedType).DebugFormat("Leaving {0}.{1}", args.Method.ReflectedType, args.Method.Name);
        }
    }
}
