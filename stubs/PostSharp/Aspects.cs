// Stand-in for PostSharp (not served): the aspect base types and their arguments, with only the
// members the code calls. Nothing is woven: the aspects are inert unless code calls their
// methods itself.
using System;
using System.Reflection;

namespace PostSharp.Aspects
{
    public enum FlowBehavior
    {
        Default,
        Return
    }

    /// <summary>
    /// The arguments of an intercepted call.
    /// </summary>
    public class Arguments
    {
        private readonly object[] mValues;

        public Arguments(params object[] values)
        {
            mValues = values ?? new object[0];
        }

        public int Count => mValues.Length;

        public object this[int index]
        {
            get => mValues[index];
            set => mValues[index] = value;
        }
    }

    public class MethodExecutionArgs
    {
        public MethodExecutionArgs(object instance, Arguments arguments)
        {
            Instance = instance;
            Arguments = arguments;
        }

        public object Instance { get; set; }

        public Arguments Arguments { get; set; }

        public MethodBase Method { get; set; }

        public FlowBehavior FlowBehavior { get; set; }
    }

    [Serializable]
    public abstract class OnMethodBoundaryAspect : Attribute
    {
        public virtual bool CompileTimeValidate(MethodBase method)
        {
            return true;
        }

        public virtual void OnEntry(MethodExecutionArgs args)
        {
        }

        public virtual void OnExit(MethodExecutionArgs args)
        {
        }
    }

    /// <summary>
    /// Marks a method whose calls a profiler describes. Inert: nothing is woven.
    /// </summary>
    [Serializable]
    public class DescribeMethodProfiling : OnMethodBoundaryAspect
    {
    }
}
