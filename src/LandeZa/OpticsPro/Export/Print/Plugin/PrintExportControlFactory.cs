/*
 * Builds the window settings and the WPF view for a print session. The view model is created from
 * the session and the injected feature, and it is set as the control's DataContext.
 */
using System;
using System.Windows;
using Dop.Export.Common;
using Dop.Export.Interfaces.Control;
using Dop.Export.Interfaces.Session;
using LandeZa.OpticsPro.Activation.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Utils;
using LandeZa.OpticsPro.Export.Print.ViewModels;
using LandeZa.OpticsPro.Export.Print.Views;
using DxONET.Common.Extension;
using DxONET.Logger.Extension;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
	internal class PrintExportControlFactory : IExportControlFactory
	{
		private readonly IOpticsProFeature opticsProFeature;

		public PrintExportControlFactory(IOpticsProFeature opticsProFeature)
		{
			// Checking here means a missing dependency fails when the plug-in is built, not later
			// when a view model is first created.
			if (opticsProFeature == null)
				throw new ArgumentNullException("opticsProFeature");
			this.opticsProFeature = opticsProFeature;
		}

		#region IExportControlFactory Members

		public IWindowDescription CreateWindowDescription(IExportSession session)
		{
			// The window can be resized but never shrinks below 1000 by 400 device-independent
			// units.
			return new ExportWindowDescription
			{
				CanResize = true,
				MinSize = new Size(1000, 400)
			};
		}

		public FrameworkElement Create(IExportSession exportSession)
		{
			Log.Helper.Print().Trace("Create PrintControlViewModel");
			// Sessions reaching this factory are expected to come from PrintExportSessionFactory;
			// any other session type throws InvalidCastException here.
			var viewModel = new PrintControlViewModel((IPrintSession) exportSession, opticsProFeature);
			Log.Helper.Print().Trace("Create print control");
			var control = new PrintControl
			{
				DataContext = viewModel
			};
			return control;
		}

		#endregion
	}
}
