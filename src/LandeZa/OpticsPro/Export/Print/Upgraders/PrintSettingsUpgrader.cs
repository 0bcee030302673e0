/*
 * Copies this module's user settings forward from a previous installation, driven by the persisted
 * NeedsUpgradedSettings flag. The version arguments from the host are ignored.
 */
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Export.Print.Properties;
using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;
using System;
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
                // Saving at once persists the flag, so a cleared flag survives restarts.
                Settings.Default.Save();
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The host upgrades every settings upgrader with the previous and current versions; this
        /// one upgrades once, when its flag asks for it.
        /// </summary>
        public void UpgradeSettings(Version previousVersion, Version currentVersion)
        {
            UpgradeSettingsIfNeeded();
        }

        public void UpgradeSettingsIfNeeded()
        {
            if (NeedsUpgradedSettings)
            {
                // Upgrade pulls in the values stored by the previous installation. Clearing the
                // flag afterwards keeps later calls from overwriting the current settings again.
                Settings.Default.Upgrade();
                NeedsUpgradedSettings = false;
            }
        }

        #endregion
    }
}
