using System.ComponentModel.Composition;
using Dop.Export.Interfaces;
using Dop.Export.Interfaces.ActionCommand;
using Dop.Export.Interfaces.Control;
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.Session;
using Dop.Export.Interfaces.Tasks;
using LandeZa.OpticsPro.Export.Print.Processing;
using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Progression;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
	[PartCreationPolicy(CreationPolicy.Shared)]
	public class PrintPlugin : IExportPlugin
	{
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
		/// Accepts a PrintProgression directly or wrapped one level deep in an IDecorator; any
		/// other progression throws.
		/// </summary>
		public string FormatProgression(IProgression progress)
		{
			var printProgress = progress as PrintProgression ??
				(progress is IDecorator<IProgression> ? ((IDecorator<IProgression>) progress).Decorated as PrintProgression : null);
			if (printProgress == null)
				throw new System.ArgumentException("Invalid progression");
			if (printProgress.Status == ProgressionStatus.Cancelling)
				return Resources.PrintCancelling;
			if (printProgress.Status == ProgressionStatus.Error)
			{
				// Anything other than a printing or processing error is shown with the
				// cancellation message.
				string template = printProgress.ErrorType == ErrorType.PrintingError
					? Resources.PrintingErrorMessage
					: printProgress.ErrorType == ErrorType.ProcessingError
						? Resources.PrintingProcessingError
						: Resources.PrintingWasCancelled;
				// Error may be null after a cancellation, and then the template gets an empty
				// string.
				return string.Format(template, printProgress.Error != null ? printProgress.Error.Message : string.Empty);
			}
			// Before the first page is written CurrentPage is 0, so the message shows page 1
			// instead.
			return string.Format(Resources.PrintProgressMessage, printProgress.CurrentPage > 0 ? printProgress.CurrentPage : 1,
				printProgress.PagesCount);
		}

		#endregion
	}

	public class PrintProgressionOptions : IProgressionWindowOptions
	{
		#region IProgressionWindowOptions Members

		/// <summary>
		/// The progress window runs on its own thread, because Print blocks the thread that calls
		/// it.
		/// </summary>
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
