/*
 * Adapts the print session exporter to the export framework's task interface. The constructor gets
 * the product description and selection manager from the service locator and builds a
 * PrintSessionExporter around the session. Execute blocks until printing ends, Cancel is passed on
 * to the exporter, and Progression is the exporter's own progression object.
 */
using Dop.Export.Interfaces.Session;
using Dop.Export.Interfaces.Tasks;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Service;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Progression;
using DxONET.Extensibility;
using DxONET.Helpers;
using DxONET.Interfaces;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
	internal class LegacyExportTask : IExportTask
	{
		private readonly IProgression progression;
		private readonly IPrintSessionExporter sessionExporter;

		/// <summary>
		/// The session must be an IPrintSession, or the cast throws InvalidCastException before
		/// anything is built.
		/// </summary>
		public LegacyExportTask(IExportSession exportSession)
		{
			IDopProductDescription dopProductDescription = Services.Helper.ServiceLocator().GetModule<IDopProductDescription>();
			IDopSelectionManager dopSelectionManager = Services.Helper.ServiceLocator().GetService<IDopSelectionManager>();
			sessionExporter = new PrintSessionExporter((IPrintSession) exportSession, dopProductDescription, dopSelectionManager,
			   PrinterDocumentWriterFactory.Instance, DispatcherHelper.Instance);
			// The exporter creates its progression in its constructor, so it can be cached here
			// once and returned unchanged.
			this.progression = sessionExporter.Progression;
		}

		#region IExportTask Members

		public void Execute()
		{
			this.sessionExporter.Print();
		}

		public bool WaitForCompletion(int millisecondsTimeout = -1)
		{
			// the blocking wait is done by the print session itself 
			return true;
		}

		public void Cancel()
		{
			this.sessionExporter.Cancel();
		}

		public IProgression Progression
		{
			get { return this.progression; }
		}

		public ExportFeature Features
		{
			get { return ExportFeature.None; }
		}

		#endregion
	}
}
