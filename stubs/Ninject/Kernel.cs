// Stand-in for the Ninject package (not served): the kernel, its settings and Get.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Ninject.Modules;
using Ninject.Parameters;
using Ninject.Syntax;

namespace Ninject
{
    public interface INinjectSettings
    {
        bool LoadExtensions { get; }
    }

    public class NinjectSettings : INinjectSettings
    {
        /// <summary>The stand-in never scans for extensions; pass them to the kernel.</summary>
        public bool LoadExtensions { get; set; } = true;
    }

    public class ActivationException : Exception
    {
        public ActivationException(string message) : base(message)
        {
        }
    }

    /// <summary>Components that extensions add to a kernel (module loader plug-ins).</summary>
    public interface IComponentContainer
    {
        void Add<T>(T component);
        IEnumerable<T> GetAll<T>();
    }

    public interface IKernel : IResolutionRoot, IDisposable
    {
        INinjectSettings Settings { get; }
        IComponentContainer Components { get; }
        IBindingToSyntax<T> Bind<T>();
        IBindingToSyntax<object> Bind(Type service);
        void Load(params INinjectModule[] modules);
        /// <summary>Loads the modules in the files matching the patterns (relative to the application's base directory).</summary>
        void Load(params string[] filePatterns);
        /// <summary>Loads every public NinjectModule of the assemblies.</summary>
        void Load(params Assembly[] assemblies);
    }

    public static class ResolutionExtensions
    {
        public static T Get<T>(this IResolutionRoot root, params IParameter[] parameters)
        {
            return (T)root.Resolve(typeof(T), parameters);
        }
    }

    public class StandardKernel : IKernel
    {
        private readonly Dictionary<Type, List<Binding>> mBindings = new Dictionary<Type, List<Binding>>();
        private readonly ComponentContainer mComponents = new ComponentContainer();
        private readonly object mSyncRoot = new object();

        public StandardKernel(params INinjectModule[] modules) : this(new NinjectSettings(), modules)
        {
        }

        public StandardKernel(INinjectSettings settings, params INinjectModule[] modules)
        {
            Settings = settings;
            Load(modules);
        }

        public INinjectSettings Settings { get; }

        public IComponentContainer Components => mComponents;

        public IBindingToSyntax<T> Bind<T>() => new BindingSyntax<T>(AddBinding(typeof(T)));

        public IBindingToSyntax<object> Bind(Type service) => new BindingSyntax<object>(AddBinding(service));

        private Binding AddBinding(Type service)
        {
            var lBinding = new Binding(service);
            lock (mSyncRoot)
            {
                if (!mBindings.TryGetValue(service, out var lList))
                {
                    mBindings[service] = lList = new List<Binding>();
                }
                lList.Add(lBinding);
            }
            return lBinding;
        }

        public void Load(params INinjectModule[] modules)
        {
            foreach (var lModule in modules)
            {
                lModule.OnLoad(this);
            }
        }

        public void Load(params string[] filePatterns)
        {
            foreach (var lPattern in filePatterns)
            {
                string lDirectory = Path.GetDirectoryName(lPattern);
                if (!Path.IsPathRooted(lDirectory))
                {
                    lDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, lDirectory);
                }
                if (!Directory.Exists(lDirectory))
                {
                    continue;
                }
                var lFiles = Directory.GetFiles(lDirectory, Path.GetFileName(lPattern));
                // Only plug-ins added through Components are asked, so with none added a pattern
                // loads nothing; Ninject's kernel also brings a plug-in of its own that loads
                // compiled modules from .dll files.
                foreach (var lPlugin in mComponents.GetAll<IModuleLoaderPlugin>())
                {
                    var lSupported = lFiles.Where(f => lPlugin.SupportedExtensions.Contains(Path.GetExtension(f), StringComparer.OrdinalIgnoreCase)).ToList();
                    if (lSupported.Count > 0)
                    {
                        lPlugin.LoadModules(lSupported);
                    }
                }
            }
        }

        public void Load(params Assembly[] assemblies)
        {
            foreach (var lAssembly in assemblies)
            {
                var lModules = lAssembly.GetExportedTypes()
                    .Where(t => typeof(INinjectModule).IsAssignableFrom(t) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null)
                    .Select(t => (INinjectModule)Activator.CreateInstance(t))
                    .ToArray();
                Load(lModules);
            }
        }

        public object Resolve(Type service, IEnumerable<IParameter> parameters)
        {
            var lArguments = (parameters ?? Enumerable.Empty<IParameter>()).ToList();
            if (IsKernelType(service))
            {
                return this;
            }
            var lBindings = BindingsOf(service);
            if (lBindings.Count > 1)
            {
                throw new ActivationException("Error activating " + service.FullName + ": more than one matching binding is available.");
            }
            if (lBindings.Count == 1)
            {
                var lBinding = lBindings[0];
                if (!lBinding.Singleton)
                {
                    return Activate(lBinding.Implementation, lArguments);
                }
                lock (lBinding)
                {
                    return lBinding.Instance ?? (lBinding.Instance = Activate(lBinding.Implementation, lArguments));
                }
            }
            if (IsSelfBindable(service))
            {
                return Activate(service, lArguments);
            }
            throw new ActivationException("Error activating " + service.FullName + ": no matching bindings are available, and the type is not self-bindable.");
        }

        public void Dispose()
        {
            lock (mSyncRoot)
            {
                foreach (var lBinding in mBindings.Values.SelectMany(b => b))
                {
                    (lBinding.Instance as IDisposable)?.Dispose();
                    lBinding.Instance = null;
                }
                mBindings.Clear();
            }
        }

        private List<Binding> BindingsOf(Type service)
        {
            lock (mSyncRoot)
            {
                return mBindings.TryGetValue(service, out var lList) ? lList.ToList() : new List<Binding>();
            }
        }

        private static bool IsKernelType(Type type)
        {
            return type == typeof(IKernel) || type == typeof(IResolutionRoot) || type == typeof(StandardKernel);
        }

        private static bool IsSelfBindable(Type type)
        {
            return !type.IsInterface && !type.IsAbstract && !type.IsValueType && type != typeof(string) && !type.ContainsGenericParameters;
        }

        private bool CanResolve(Type type)
        {
            return BindingsOf(type).Count > 0 || IsKernelType(type);
        }

        /// <summary>
        /// Builds the type with the public constructor that the arguments (by name), the bindings,
        /// the parameters' default values and self-binding satisfy best, as Ninject scores them.
        /// </summary>
        private object Activate(Type type, List<IParameter> arguments)
        {
            ConstructorInfo lBest = null;
            int lBestScore = int.MinValue;
            foreach (var lConstructor in type.GetConstructors())
            {
                int lScore = 1;
                foreach (var lParameter in lConstructor.GetParameters())
                {
                    if (arguments.Any(a => a.Name == lParameter.Name) || CanResolve(lParameter.ParameterType) || lParameter.HasDefaultValue || IsSelfBindable(lParameter.ParameterType))
                    {
                        lScore++;
                    }
                    else
                    {
                        lScore = int.MinValue;
                        break;
                    }
                }
                // A constructor whose parameters are all satisfied scores one plus its parameter
                // count, so two can tie only with equal counts, and then the first of them that
                // GetConstructors returns is kept; Ninject instead throws an ActivationException
                // when constructors tie for the top score.
                if (lScore > lBestScore || (lScore == lBestScore && lBest != null && lConstructor.GetParameters().Length > lBest.GetParameters().Length))
                {
                    lBest = lConstructor;
                    lBestScore = lScore;
                }
            }
            if (lBest == null || lBestScore == int.MinValue)
            {
                throw new ActivationException("Error activating " + type.FullName + ": no constructor can be satisfied.");
            }
            var lValues = lBest.GetParameters().Select(p => ValueFor(p, arguments)).ToArray();
            try
            {
                return lBest.Invoke(lValues);
            }
            catch (TargetInvocationException ex) when (ex.InnerException != null)
            {
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
                throw;
            }
        }

        private object ValueFor(ParameterInfo parameter, List<IParameter> arguments)
        {
            var lArgument = arguments.FirstOrDefault(a => a.Name == parameter.Name);
            if (lArgument != null)
            {
                return lArgument.GetValue();
            }
            if (CanResolve(parameter.ParameterType) || !parameter.HasDefaultValue)
            {
                return Resolve(parameter.ParameterType, null);
            }
            return parameter.DefaultValue;
        }

        private sealed class Binding
        {
            public Binding(Type service)
            {
                Service = service;
                Implementation = service;
            }

            public Type Service { get; }
            public Type Implementation { get; set; }
            /// <summary>
            /// Named sets this, but Resolve never reads it, so a named binding counts like any
            /// other binding of its service and Get has no way to ask for a name; Ninject can
            /// resolve a binding by its name.
            /// </summary>
            public string Name { get; set; }
            public bool Singleton { get; set; }
            public object Instance { get; set; }
        }

        private sealed class BindingSyntax<T> : IBindingToSyntax<T>, IBindingInSyntax<T>
        {
            private readonly Binding mBinding;

            public BindingSyntax(Binding binding)
            {
                mBinding = binding;
            }

            public IBindingInSyntax<T> To<TImplementation>() where TImplementation : T => To(typeof(TImplementation));

            public IBindingInSyntax<T> To(Type implementation)
            {
                if (!mBinding.Service.IsAssignableFrom(implementation))
                {
                    throw new ArgumentException(implementation.FullName + " does not implement " + mBinding.Service.FullName + ".");
                }
                mBinding.Implementation = implementation;
                return this;
            }

            public IBindingInSyntax<T> ToSelf() => To(mBinding.Service);

            public void InSingletonScope() => mBinding.Singleton = true;

            public void InTransientScope() => mBinding.Singleton = false;

            public IBindingInSyntax<T> Named(string name)
            {
                mBinding.Name = name;
                return this;
            }
        }

        private sealed class ComponentContainer : IComponentContainer
        {
            private readonly List<object> mItems = new List<object>();

            public void Add<T>(T component)
            {
                lock (mItems)
                {
                    mItems.Add(component);
                }
            }

            public IEnumerable<T> GetAll<T>()
            {
                lock (mItems)
                {
                    return mItems.OfType<T>().ToList();
                }
            }
        }
    }
}
