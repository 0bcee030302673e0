/*
 * Shared module that builds a new print window on each call. The window's data context is a new
 * PrintWindowViewModel for the given session and service.
 */
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.ViewModels;
using LandeZa.OpticsPro.Export.Print.Views;
using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;
using System.ComponentModel.Composition;

namespace LandeZa.OpticsPro.Export.Print.Service
{
    [PartCreationPolicy(CreationPolicy.Shared)]
    public class PrintWindowFactory : IPrintWindowFactory, ISharedModule
    {
        public IPrintWindow CreatePrintWindow(IPrintSession printSession, IPrintService printService)
        {
            return new PrintWindow { DataContext = new PrintWindowViewModel(printSession, printService) };
        }
    }
}
