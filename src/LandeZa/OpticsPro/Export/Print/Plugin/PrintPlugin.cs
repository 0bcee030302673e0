/*
 * Registers printing with the export framework as one shared MEF part and wires its factories
 * together. Items become print items, the session factory places sessions under the print
 * service's temporary folder, and the task factory runs each session through the blocking
 * exporter. The formatter then turns the exporter's PrintProgression into window text: a
 * cancelling notice, an error message chosen by error type, or a page counter.
 */
using System.ComponentModel.Composition;
using System.Windows.Input;
using Dop.Export.Interfaces;
using Dop.Export.Interfaces.ActionCommand;
using Dop.Export.Interfaces.Control;
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.Session;
using Dop.Export.Interfaces.Tasks;
using LandeZa.OpticsPro.Export.Print.Processing;
using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Activation.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Progression;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
	/// <summary>
	/// With the Shared creation policy, the container builds a single PrintPlugin and hands the
	/// same instance to every importer.
	/// </summary>
	[Export(typeof(IExportPlugin))]
	[PartCreationPolicy(CreationPolicy.Shared)]
	public class PrintPlugin : IExportPlugin
	{
		/// <summary>
		/// The export framework builds the plug-in once; its sessions keep their rendered images
		/// under the print service's temporary folder, which the service empties at start-up. The
		/// trial state is handed on to the print control.
		/// </summary>
		[ImportingConstructor]
		public PrintPlugin(IOpticsProFeature opticsProFeature, IPrintService printService)
		{
			Description = new PrintDescription();
			CommandDescriptor = new PrintCommandDescriptor();
			ExportItemFactory = new PrintExportItemFactory();
			ExportControlFactory = new PrintExportControlFactory(opticsProFeature);
			// The folder is read once, so every session shares the same path for as long as this
			// plug-in lives.
			ExportSessionFactory = new PrintExportSessionFactory(printService.TemporaryPrintFilesFolder);
			ExportTaskFactory = new PrintExportTaskFactory();
			// Printing offers no action commands.
			ActionCommandFactory = null;
			// Both options are constant true: a custom thread and a modal progress window are
			// requested for every print.
			ProgressionWindowOptions = new PrintProgressionOptions();
			ProgressionFormatter = new PrintProgressionDescription();
		}

		#region IExportPlugin Members

		public IDescription Description { get; private set; }

		public IExportCommandDescriptor CommandDescriptor { get; private set; }

		public IExportItemFactory ExportItemFactory { get; private set; }

		public IExportControlFactory ExportControlFactory { get; private set; }

		public IExportSessionFactory ExportSessionFactory { get; private set; }

		public IExportTaskFactory ExportTaskFactory { get; private set; }

		public IActionCommandFactory ActionCommandFactory { get; private set; }

		public IProgressionWindowOptions ProgressionWindowOptions { get; private set; }

		public IProgressionFormatter ProgressionFormatter { get; private set; }

		#endregion
	}

	public class PrintDescription : IDescription
	{
		#region IDescription Members

		public string Name
		{
			get { return Resources.PrintWindowTitle; }
		}

		#endregion
	}

	/// <summary>
	/// The export command is offered as Print, on Ctrl+P like the print command.
	/// </summary>
	public class PrintCommandDescriptor : IExportCommandDescriptor
	{
		#region IExportCommandDescriptor Members

		public string Text
		{
			get { return Resources.PrintWindowTitle; }
		}

		public Key Key
		{
			get { return Key.P; }
		}

		public ModifierKeys Modifiers
		{
			get { return ModifierKeys.Control; }
		}

		#endregion
	}

	/// <summary>
	/// Turns a print progression into the title and message shown in the progress window. The
	/// subtitle is always empty.
	/// </summary>
	public class PrintProgressionDescription : IProgressionFormatter
	{
		#region IProgressionFormatter Members

		public string FormatTitle(IProgression progression)
		{
			return Resources.PrintProgressTitle;
		}

		public string FormatSubtitle(IProgression progression)
		{
			return string.Empty;
		}

		/// <summary>
		/// Only a PrintProgression, or a decorator that wraps one directly, can be formatted;
		/// anything else throws ArgumentException.
		/// </summary>
		public string FormatProgression(IProgression progress)
		{
			var printProgress = progress as PrintProgression ??
				(progress is IDecorator<IProgression> ? ((IDecorator<IProgression>) progress).Decorated as PrintProgression : null);
			if (printProgress == null)
				throw new System.ArgumentException("Invalid progression");
			// Cancelling is checked before Error, so the cancelling notice wins while the status
			// is still Cancelling.
			if (printProgress.Status == ProgressionStatus.Cancelling)
				return Resources.PrintCancelling;
			if (printProgress.Status == ProgressionStatus.Error)
			{
				// PrintingError and ProcessingError each get their own template, and every other
				// error type, PrintingCancelled included, falls back to the cancelled message.
				string template = printProgress.ErrorType == ErrorType.PrintingError
					? Resources.PrintingErrorMessage
					: printProgress.ErrorType == ErrorType.ProcessingError
						? Resources.PrintingProcessingError
						: Resources.PrintingWasCancelled;
				// The exception's message fills the template's first placeholder, or an empty
				// string when only the error type was recorded.
				return string.Format(template, printProgress.Error != null ? printProgress.Error.Message : string.Empty);
			}
			// The page shown is never below 1, so before the first page is written, with
			// CurrentPage 0 and 3 pages, the message is formatted with 1 and 3.
			return string.Format(Resources.PrintProgressMessage, printProgress.CurrentPage > 0 ? printProgress.CurrentPage : 1,
				printProgress.PagesCount);
		}

		#endregion
	}

	public class PrintProgressionOptions : IProgressionWindowOptions
	{
		#region IProgressionWindowOptions Members

		public bool CreateCustomThread
		{
			get { return true; }
		}

		public bool ShowModalProgressWindow
		{
			get { return true; }
		}

		#endregion
	}
}
