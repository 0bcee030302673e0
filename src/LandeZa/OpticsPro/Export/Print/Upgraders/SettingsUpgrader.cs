/*
 * Shared settings upgrader that carries this module's user settings over from the previous
 * application version through Settings.Default.Upgrade; both version arguments are ignored, so it
 * behaves the same for any pair.
 */
namespace LandeZa.OpticsPro.Export.Print.Upgraders
{
    #region Using Directives

    using System;
    using System.ComponentModel.Composition;

    using LandeZa.OpticsPro.Export.Print.Properties;
    using LandeZa.OpticsPro.Interfaces;

    using DxONET.Extensibility;

    #endregion

    [PartCreationPolicy(CreationPolicy.Shared)]
    public class SettingsUpgrader : ISettingsUpgrader, ISharedModule
    {
        #region Methods

        public void UpgradeSettings(Version previousVersion, Version currentVersion)
        {
            Settings.Default.Upgrade();
        }

        #endregion // Methods
    }
}
