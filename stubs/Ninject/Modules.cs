// Stand-in for the Ninject package (not served): modules, bindings and module loading.
using System;
using System.Collections.Generic;

namespace Ninject.Modules
{
    public interface INinjectModule
    {
        string Name { get; }
        void OnLoad(IKernel kernel);
    }

    /// <summary>A group of bindings; Load declares them through Bind.</summary>
    public abstract class NinjectModule : INinjectModule
    {
        public IKernel Kernel { get; private set; }

        public virtual string Name => GetType().FullName;

        public void OnLoad(IKernel kernel)
        {
            Kernel = kernel;
            Load();
        }

        public abstract void Load();

        protected Syntax.IBindingToSyntax<T> Bind<T>() => Kernel.Bind<T>();
    }

    /// <summary>Loads modules from files of the extensions it supports (found by IKernel.Load(patterns)).</summary>
    public interface IModuleLoaderPlugin
    {
        IEnumerable<string> SupportedExtensions { get; }
        void LoadModules(IEnumerable<string> filenames);
    }
}

namespace Ninject.Syntax
{
    public interface IResolutionRoot
    {
        /// <summary>Resolves one instance of the service, matching the parameters by name.</summary>
        object Resolve(Type service, IEnumerable<Parameters.IParameter> parameters);
    }

    public interface IBindingToSyntax<T>
    {
        IBindingInSyntax<T> To<TImplementation>() where TImplementation : T;
        IBindingInSyntax<T> To(Type implementation);
        IBindingInSyntax<T> ToSelf();
    }

    public interface IBindingInSyntax<T>
    {
        void InSingletonScope();
        void InTransientScope();
        IBindingInSyntax<T> Named(string name);
    }
}

namespace Ninject.Parameters
{
    public interface IParameter
    {
        string Name { get; }
        object GetValue();
    }

    /// <summary>A value for the constructor parameter of the same name.</summary>
    public class ConstructorArgument : IParameter
    {
        private readonly object mValue;

        public ConstructorArgument(string name, object value)
        {
            Name = name;
            mValue = value;
        }

        public string Name { get; }

        public object GetValue() => mValue;
    }
}

namespace Ninject.Infrastructure.Language
{
    public static class ExtensionsForIEnumerable
    {
        public static void Map<T>(this IEnumerable<T> series, Action<T> action)
        {
            foreach (T item in series)
            {
                action(item);
            }
        }

        public static IEnumerable<T> ToEnumerable<T>(this IEnumerable<T> series)
        {
            foreach (T item in series)
            {
                yield return item;
            }
        }
    }
}
