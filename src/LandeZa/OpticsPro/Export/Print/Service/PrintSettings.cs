/*
 * Holds the printer, layout, metadata and colour settings for a print session and loads or saves
 * them together. The layout settings are given the same printer settings instance at construction.
 * Saving asks each part to save and then writes the application's default settings store.
 */
using System;
using System.Linq;
using System.Reflection;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Export.Print.Models;
using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Export.Print.Utils;
using IColorManagementSettings = LandeZa.OpticsPro.Export.Print.Interfaces.Models.IColorManagementSettings;
using IMetadataSettings = LandeZa.OpticsPro.Export.Print.Interfaces.Models.IMetadataSettings;
using PrinterSettings = LandeZa.OpticsPro.Export.Print.Models.PrinterSettings;

namespace LandeZa.OpticsPro.Export.Print.Service
{
	/// <summary>
	///   The class that contains and persists the settings for the print session.
	/// </summary>
	internal class PrintSettings : IPrintSettings
	{
		public PrintSettings()
		{
			PrinterSettings = new PrinterSettings();
			LayoutSettings = new LayoutSettings(PrinterSettings);
			MetadataSettings = new MetadataSettings();
			ColorManagementSettings = new ColorManagementSettings();
		}

		public IPrinterSettings PrinterSettings { get; private set; }

		public ILayoutSettings LayoutSettings { get; private set; }

		public IMetadataSettings MetadataSettings { get; private set; }

		public IColorManagementSettings ColorManagementSettings { get; private set; }

		public void LoadSettings()
		{
			ExecuteSettings(x => x.LoadSettings());
		}

		public void SaveSettings()
		{
			ExecuteSettings(x => x.SaveSettings());
			// This store is written only after every part has saved its values into it.
			Settings.Default.Save();
		}

		private void ExecuteSettings(Action<ISettingsBase> action)
		{
			// Properties are selected by their declared type. A part is included only if its
			// interface type derives from ISettingsBase, whatever the object behind it implements.
			// Reflection does not promise any property order, so the parts must not depend on
			// being handled in a set sequence.
			foreach (ISettingsBase setting in GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public)
				.Where(info => typeof(ISettingsBase).IsAssignableFrom(info.PropertyType))
				.Select(x => (ISettingsBase) x.GetValue(this, null)))
				action(setting);
		}
	}
}
