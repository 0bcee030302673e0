/*
 * Supplies the storage behind the shared collection of custom print ICC profiles. The serialized
 * profile list is read from the application settings and written back to them, and every write
 * saves the settings at once.
 */
using System.ComponentModel.Composition;
using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;
using DxONET.Logger;

using LandeZa.OpticsPro.Export.Print.Properties;
using Dop.Correction.ICC.IccProfiles;

namespace LandeZa.OpticsPro.Export.Print.Icc
{
    [ExportModuleType]
    [PartCreationPolicy(CreationPolicy.Shared)]
    public class PrintIccProfilesCollection : IccProfilesCollectionBase<PrintIccProfile>, ISharedModule
    {
        protected override string SerializedProfiles
        {
            get
            {
                return Settings.Default.ColorManagementCustomIccProfiles;
            }
            set
            {
                Settings.Default.ColorManagementCustomIccProfiles = value;
                Settings.Default.Save();
            }
        }
    }
}
