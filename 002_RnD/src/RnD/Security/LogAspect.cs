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
        private readonly bool mLogArguments;

        public LogAspect()
        {
        }

        /// <summary>
        /// With aLogArguments the entry line also lists the call's argument values.
        /// </summary>
        public LogAspect(bool aLogArguments)
        {
            mLogArguments = aLogArguments;
        }

        public override void OnEntry(MethodExecutionArgs args)
        {
            if (mLogArguments && args.Arguments != null)
            {
                LogManager.GetLogger(args.Method.ReflectedType).DebugFormat("Entering {0}.{1}({2})", args.Method.ReflectedType, args.Method.Name, string.Join(", ", System.Linq.Enumerable.Select(System.Linq.Enumerable.Range(0, args.Arguments.Count), i => args.Arguments[i])));
                return;
            }
            LogManager.GetLogger(args.Method.ReflectedType).DebugFormat("Entering {0}.{1}", args.Method.ReflectedType, args.Method.Name);
        }

        public override void OnExit(MethodExecutionArgs args)
        {
            LogManager.GetLogger(args.Method.ReflectedType).DebugFormat("Leaving {0}.{1}", args.Method.ReflectedType, args.Method.Name);
        }
    }
}
