// Stand-in for the host's DxONET.Extensibility module system: the module marker ISharedModule,
// the IService life cycle, the Services entry point with its service locator, and the
// ExportModuleType attribute (a MEF InheritedExport).
using System;
using System.ComponentModel.Composition;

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
        public static Services Helper { get; private set; }
    }

    public static class ServiceLocatorHelperExtension
    {
        public static ServiceLocator ServiceLocator(this Services services)
        {
            return null;
        }
    }

    /// <summary>
    /// Finds the host's modules and services.
    /// </summary>
    public sealed class ServiceLocator
    {
        public T GetModule<T>(string contract = null)
        {
            return default(T);
        }

        public T GetService<T>()
        {
            return default(T);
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
