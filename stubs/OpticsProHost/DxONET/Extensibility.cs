// Stand-in for the host's DxONET.Extensibility module system: the module marker ISharedModule,
// the IService life cycle, the Services entry point with its service locator, and the
// ExportModuleType attribute (a MEF InheritedExport). The locator answers from instances the
// host registered, else from the host's MEF container.
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;

namespace DxONET.Extensibility
{
    /// <summary>
    /// Marks a module the host shares (one instance per container).
    /// </summary>
    public interface ISharedModule
    {
    }

    /// <summary>
    /// A service the host starts after composition and closes at exit.
    /// </summary>
    public interface IService
    {
        void InitService();

        bool CanCloseService();

        void CloseService();
    }

    /// <summary>
    /// Entry point of the host services; used as Services.Helper.ServiceLocator().
    /// </summary>
    public sealed class Services
    {
        public static readonly Services Helper = new Services();

        private readonly ServiceLocator locator = new ServiceLocator();

        private Services()
        {
        }

        internal ServiceLocator Locator
        {
            get { return locator; }
        }
    }

    public static class ServiceLocatorHelperExtension
    {
        public static ServiceLocator ServiceLocator(this Services services)
        {
            if (services == null)
            {
                throw new ArgumentNullException("services");
            }

            return services.Locator;
        }
    }

    /// <summary>
    /// Finds modules and services: first among the instances registered by the host, then in the
    /// MEF container the host composed its parts in.
    /// </summary>
    public sealed class ServiceLocator
    {
        private readonly object sync = new object();
        private readonly Dictionary<string, object> instances = new Dictionary<string, object>();

        /// <summary>
        /// The host's MEF container, if any.
        /// </summary>
        public CompositionContainer Container { get; set; }

        public void Register<T>(T instance, string contract = null)
        {
            lock (sync)
            {
                instances[Key(typeof(T), contract)] = instance;
            }
        }

        public T GetModule<T>(string contract = null)
        {
            return Resolve<T>(contract);
        }

        public T GetService<T>()
        {
            return Resolve<T>(null);
        }

        private T Resolve<T>(string contract)
        {
            lock (sync)
            {
                object instance;
                if (instances.TryGetValue(Key(typeof(T), contract), out instance))
                {
                    return (T)instance;
                }
            }

            var container = Container;
            if (container != null)
            {
                return contract == null ? container.GetExportedValueOrDefault<T>() : container.GetExportedValueOrDefault<T>(contract);
            }

            return default(T);
        }

        private static string Key(Type type, string contract)
        {
            return type.FullName + "|" + (contract ?? string.Empty);
        }
    }
}

namespace DxONET.Extensibility.Attributes
{
    /// <summary>
    /// Exports a class, or every class implementing an interface, as a host module; like MEF's
    /// InheritedExport: without arguments the contract is the decorated type itself.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = true, Inherited = false)]
    public class ExportModuleTypeAttribute : InheritedExportAttribute
    {
        public ExportModuleTypeAttribute()
        {
        }

        public ExportModuleTypeAttribute(string contractName, Type contractType)
            : base(contractName, contractType)
        {
        }
    }
}
