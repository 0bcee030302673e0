/*
 * Drives one print session from image processing to the printer queue and reports it through a
 * PrintProgression. The constructor subscribes to item events, sizes the progression from the
 * layout and page count, and builds the paginator. Print runs PrintDocument on the UI dispatcher,
 * which starts an asynchronous write, then blocks until the progression reaches Error or
 * Completed. Writer events advance pages and release paginator pages, and completion handling
 * decides among completed, cancelled and failed. Cancel is shared by user cancellation, processing
 * errors and writer cancellation; once isCancelled is set, item and page events do nothing.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Printing;
using System.Threading;
using System.Windows;
using System.Windows.Documents.Serialization;
using System.Windows.Threading;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Processing;
using LandeZa.OpticsPro.Export.Print.Utils;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Interfaces.Progression;
using DxONET.Interfaces;
using DxONET.Logger.Extension;
using PostSharp.Patterns.Contracts;
using IDocumentWriter = LandeZa.OpticsPro.Export.Print.Interfaces.IDocumentWriter;
using IDocumentWriterFactory = LandeZa.OpticsPro.Export.Print.Interfaces.IDocumentWriterFactory;
using IPrintSession = LandeZa.OpticsPro.Export.Print.Interfaces.IPrintSession;
using IPrintSessionExporter = LandeZa.OpticsPro.Export.Print.Interfaces.IPrintSessionExporter;

namespace LandeZa.OpticsPro.Export.Print.Service
{
	/// <summary>
	///   The class that handles the print session lifecycle.
	/// </summary>
	internal class PrintSessionExporter : IPrintSessionExporter
	{
		/// <summary>
		/// Set only by ProgressionStatusChanged, and never reset, so each exporter can be printed
		/// to completion once.
		/// </summary>
		private readonly ManualResetEvent printCompletedEvent;
		private readonly IPrintSession printSession;
		private readonly PrintDocumentPaginator paginator;
		private readonly Processing.PrintProgression progression;
		private readonly IDocumentWriterFactory documentWriterFactory;
		private readonly IDispatcherHelper dispatcherHelper;

		/// <summary>
		/// Stays null until PrintDocument runs, so an early Cancel only cancels processing.
		/// </summary>
		private IDocumentWriter documentWriter;
		/// <summary>
		/// Once set, this is never cleared: item results and page progress are ignored from then
		/// on.
		/// </summary>
		private bool isCancelled;

		/// <summary>
		///   Initializes a new instance of the <see cref="PrintSessionExporter" /> class.
		/// </summary>
		/// <param name="printSession">Print Session</param>
		/// <param name="productDescription">Product Description</param>
		/// <param name="selectionManager">Selection Manager</param>
		/// <param name="documentWriterFactory">Document Writer <see cref="IDocumentWriterFactory" /></param>
		/// <param name="dispatcherHelper">Dispatcher Helper</param>
		public PrintSessionExporter([NotNull] IPrintSession printSession, IDopProductDescription productDescription,
			IDopSelectionManager selectionManager, [NotNull] IDocumentWriterFactory documentWriterFactory,
			[NotNull] IDispatcherHelper dispatcherHelper)
		{
			printCompletedEvent = new ManualResetEvent(false);
			this.printSession = printSession;
			this.printSession.ItemProcessed += OnItemProcessed;
			this.documentWriterFactory = documentWriterFactory;
			this.dispatcherHelper = dispatcherHelper;
			isCancelled = false;
			documentWriter = null;
			progression = new Processing.PrintProgression(ComputeProgressRatio(), (uint) this.printSession.ItemCount,
				(uint) this.printSession.ComputePageCount());
			// The handler is attached before the first status change, so every change from Active
			// onward can release the wait in Print.
			progression.ProgressionStatusChanged += ProgressionStatusChanged;
			progression.Status = ProgressionStatus.Active;
			paginator = new PrintDocumentPaginator(printSession, productDescription, selectionManager);
		}

		/// <summary>
		///   Cancel the print session.
		/// </summary>
		/// <remarks>
		///   This action does not wait for the cancelation.
		/// </remarks>
		public void Cancel()
		{
			// The flag is set first so that item and page events already queued are ignored while
			// cancellation proceeds.
			isCancelled = true;
			CancelProcessing();
			CancelPrinting();
		}

		/// <summary>
		///   Print/Exports the given print session.
		///   Note: The method will be stuck until the the print session is completed.
		/// </summary>
		public void Print()
		{
			// PrintDocument only starts the asynchronous write, so the wait below is what keeps
			// Print blocking until the write has finished.
			Dispatch(false, PrintDocument);
			printCompletedEvent.WaitOne();
		}

		public IProgression Progression => progression;

		private void CancelPrinting()
		{
			if (documentWriter != null)
			{
				Log.Helper.Print().Trace("Print session is canceled");
				progression.Status = ProgressionStatus.Cancelling;
				// The writer belongs to the dispatcher thread, so CancelAsync is posted there
				// without waiting, which lets Cancel return at once.
				Dispatch(true, documentWriter.CancelAsync);
			}
			else
				Log.Helper.Print().Trace("Print session is canceled but documentWriter=null");
		}

		private void CancelProcessing()
		{
			paginator.CancelDocument();
		}

		private void Dispatch(bool async, Action action)
		{
			if (action == null)
				return;
			// Without a WPF Application, as when no UI is running, the action runs inline on the
			// calling thread.
			if (Application.Current != null)
			{
				if (async)
					dispatcherHelper.DispatchAsync(action, DispatcherPriority.Normal, false);
				else
					dispatcherHelper.DispatchSync(action, DispatcherPriority.Normal);
			}
			else
				action();
		}

		private double ComputeProgressRatio()
		{
			// The share of the scale given to processing grows with the number of images on a
			// page. A 2 by 3 layout with 10 items gives 6 per page, so 0.5 + 5 × 0.05 = 0.75; nine
			// or more per page reaches the 0.9 cap.
			int itemsPerPage = Math.Min(printSession.Settings.LayoutSettings.Columns*printSession.Settings.LayoutSettings.Rows,
				printSession.ItemCount);
			return Math.Min(0.5 + (itemsPerPage - 1)*0.05, 0.9);
		}

		private void OnItemProcessed(IProcessingItem processingItem)
		{
			if (isCancelled)
			{
				Log.Helper.Print().Trace("Print item: {0} has been canceled", processingItem.ProcessingSource.Name);
				return;
			}
			if (processingItem.Status == ProcessingItemStatus.Processed)
			{
				Log.Helper.Print().Trace("Print item: {0} is processed correctly", processingItem.ProcessingSource.Name);
				progression.IncrementProcessed();
			}
			else if (processingItem.Status == ProcessingItemStatus.Error)
			{
				// The first error listed is the one reported, and it may be null when the item
				// lists no errors.
				Exception mostSevereError = null;
				if (processingItem.Errors.Any())
					mostSevereError = processingItem.Errors.First();
				Log.Helper.Print()
					.Trace("Print item: {0} is not processed correctly {1}", processingItem.ProcessingSource.Name,
						mostSevereError != null ? mostSevereError.Message : string.Empty);
				progression.SetError(ErrorType.ProcessingError, mostSevereError);
				// One failed image stops the whole session, and the error recorded just before is
				// kept because the Error status is final.
				Cancel();
			}
			else
				Log.Helper.Print().Trace("Print item: {0} status is unknown");
		}

		private void PrintDocument()
		{
			progression.Status = ProgressionStatus.Progressing;
			// This check runs before any writer exists, so the Cancel below only cancels the
			// paginator and logs that there is no writer.
			if (printSession.Items.Any(x => string.IsNullOrEmpty(x.SourcePath)))
			{
				progression.SetError(ErrorType.ProcessingError, new Exception("Could not find one or more images."));
				Log.Helper.Print().Trace("Print error: not found one or more images");
				Cancel();
				return;
			}

			PrintQueue printerQueue = printSession.Settings.PrinterSettings.SelectedPrinter;
			Log.Helper.Print().Trace("Print queue is: {0}", printerQueue.Name);
			documentWriter = documentWriterFactory.CreateDocumentWriter(printerQueue);
			Log.Helper.Print().Trace("Print document writer created");
			// Handlers are attached before WriteAsync so that no progress or completion event is
			// missed.
			SubscribeWriterEvents();
			documentWriter.WriteAsync(paginator, printSession.Settings.PrinterSettings.PrintTicket);
			Log.Helper.Print().Trace("Print WriteAsync started");
		}

		private void SubscribeWriterEvents()
		{
			documentWriter.WritingProgressChanged += WritingProgressChanged;
			documentWriter.WritingCompleted += OnPrintCompleted;
			documentWriter.WritingCancelled += OnPrintCanceled;
		}

		private void UnsubscribeWriterEvents()
		{
			documentWriter.WritingProgressChanged -= WritingProgressChanged;
			documentWriter.WritingCompleted -= OnPrintCompleted;
			documentWriter.WritingCancelled -= OnPrintCanceled;
		}

		private void OnPrintCompleted(object sender, WritingCompletedEventArgs writingCompletedEventArgs)
		{
			Log.Helper.Print().Trace("Print completed");
			UnsubscribeWriterEvents();
			// A writer-side cancel that was not asked for here is recorded as a PrintingCancelled
			// error. A requested cancel that left no error ends as Completed at Maximum instead,
			// so Print still returns.
			if (writingCompletedEventArgs.Cancelled || isCancelled)
			{
				Log.Helper.Print().Trace("Print canceled");
				if (!isCancelled)
				{
					Log.Helper.Print().Trace("Print canceled with error");
					paginator.CancelDocument();
					progression.SetError(ErrorType.PrintingCancelled, null);
				}
				// The queued job is found by matching its Name against the paginator's ToString
				// text.
				CancelCurrentJob(paginator.ToString());
				if (progression.Status != ProgressionStatus.Error)
				{
					Log.Helper.Print().Trace("Print has no error");
					progression.Current = progression.Maximum;
					progression.Status = ProgressionStatus.Completed;
				}
			}
			else if (writingCompletedEventArgs.Error != null)
			{
				Log.Helper.Print().Trace("Print encountered an exception {0}", writingCompletedEventArgs.Error.Message);
				progression.SetError(ErrorType.PrintingError, writingCompletedEventArgs.Error);
				// On a write failure that was not already being cancelled, processing is stopped
				// and any queued job is removed as well.
				if (!isCancelled)
				{
					Cancel();
					CancelCurrentJob(paginator.ToString());
				}
			}
			else
			{
				Log.Helper.Print().Trace("Print completed correctly");
				progression.Current = progression.Maximum;
				progression.Status = ProgressionStatus.Completed;
			}
		}

		private void OnPrintCanceled(object sender, WritingCancelledEventArgs writingCancelledEventArgs)
		{
			// A cancelled write goes through the same Cancel path as a user request; isCancelled
			// then makes later page events no-ops.
			Cancel();
		}

		private void ProgressionStatusChanged(IProgression sender, ProgressionStatus status)
		{
			// Completed and Error are the only final states, and Cancelling does not release
			// Print.
			if (status == ProgressionStatus.Error || status == ProgressionStatus.Completed)
				printCompletedEvent.Set();
		}

		private void CancelCurrentJob(string jobName)
		{
			try
			{
				Log.Helper.Print().Trace("Print job has been canceled: {0}", jobName);
				PrintSystemJobInfo info =
					printSession.Settings.PrinterSettings.SelectedPrinter.GetPrintJobInfoCollection().FirstOrDefault(j => j.Name == jobName);
				if (info != null)
					info.Cancel();
			}
			catch (PrintJobException e)
			{
				Log.Helper.Print().Warn(e, "Could not cancel job: {0}", jobName);
			}
		}

		private void WritingProgressChanged(object sender, WritingProgressChangedEventArgs e)
		{
			if (isCancelled)
				return;
			// Only whole fixed pages count, each advancing the page counter once.
			if (e.WritingLevel == WritingProgressChangeLevel.FixedPageWritingProgress)
			{
				progression.IncrementPage();
			}
			// e.Number - 1 is passed as the page index, so the paginator can free that page once
			// it has been written.
			if (e.WritingLevel == WritingProgressChangeLevel.FixedPageWritingProgress)
				paginator.ReleasePage(e.Number - 1);
		}
	}
}
