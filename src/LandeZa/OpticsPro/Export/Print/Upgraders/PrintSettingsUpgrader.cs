using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Export.Print.Properties;
using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;
using System.ComponentModel.Composition;

namespace LandeZa.OpticsPro.Export.Print.Upgraders
{
    [PartCreationPolicy(CreationPolicy.Shared)]
    public class PrintSettingsUpgrader : ISettingsUpgrader, ISharedModule
    {
        #region Properties

        public bool NeedsUpgradedSettings
        {
            get
            {
                return Settings.Default.NeedsUpgradedSettings;
            }
            set
            {
                Settings.Default.NeedsUpgradedSettings = value;
                Settings.Default.Save();
            }
        }

        #endregion

        #region Public Methods

        public void UpgradeSettingsIfNeeded()
        {
            if (NeedsUpgradedSettings)
            {
                Settings.Default.Upgrade();
                NeedsUpgradedSettings = false;
            }
        }

        #endregion
    }
}
