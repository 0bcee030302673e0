namespace LandeZa.OpticsPro.Export.Print.Service
{
    using System;
    using System.Printing;
    using System.Windows.Documents;
    using System.Windows.Documents.Serialization;
    using System.Windows.Xps;
    using System.Windows.Xps.Serialization;

    using LandeZa.OpticsPro.Export.Print.Interfaces;
    using LandeZa.OpticsPro.Export.Print.Utils;

    using global::DxONET.Logger.Extension;

    /// <summary>
    /// Wrapper for <code>XpsDocumentWriter</code>
    /// </summary>
    public partial class PrinterDocumentWriter : IDocumentWriter
    {
        #region fields

        private readonly XpsDocumentWriter documentWriter;

        private readonly PrintQueue printQueue;

        #endregion fields

        /// <summary>
        /// Cancels the asynchronous write operation.
        /// </summary>
        public void CancelAsync()
        {
            try
            {
                // Cancelling finalizes the XPS document, so XPS is switched off on the queue
                // before the writer is cancelled.
                this.printQueue.PropertiesCollection.GetProperty("IsXpsEnabled").Value = false; // Cancel fixes the document so we need to open a new session
                this.documentWriter.CancelAsync();
            }
            catch (XpsWriterException e)
            {
                // When cancellation fails, subscribers still get a completion event flagged as
                // cancelled with the exception attached.
                Log.Helper.Print().Warn("Could not cancel write", e);
                this.RaiseWritingCompleted(this, new WritingCompletedEventArgs(true, null, e));
            }
        }

        /// <summary>
        /// The printing progress has changed. This event is raised by the write, writeasync, write visuals, 
        /// and writevisualsasync methods from a XpsDocumentWriter class.
        /// </summary>
        public event WritingProgressChangedEventHandler WritingProgressChanged;

        /// <summary>
        /// The printing process has completed.
        /// </summary>
        public event WritingCompletedEventHandler WritingCompleted;

        /// <summary>
        /// The current printing job has been cancelled.
        /// </summary>
        public event WritingCancelledEventHandler WritingCancelled;

        /// <summary>
        /// Asynchronously outputs a <code>DocumentPaginator</code> object to a <code>PrintTicket</code> associated with a PrintQueue.
        /// </summary>
        /// <param name="documentPaginator"></param>
        /// <param name="printTicket"></param>
        public void WriteAsync(DocumentPaginator documentPaginator, PrintTicket printTicket)
        {
            try
            {
                // The paginator's ToString supplies the queue job description shown to the user.
                this.printQueue.CurrentJobSettings.Description = documentPaginator.ToString();
                this.ReassignPrintTicketOnDemand(printTicket);
                this.documentWriter.WriteAsync(documentPaginator, printTicket);
            }
            catch (Exception e)
            {
                // Any failure is reported through WritingCompleted with cancelled set to false,
                // never thrown to the caller.
                Log.Helper.Print().Warn("Could write async", e);
                this.RaiseWritingCompleted(this, new WritingCompletedEventArgs(false, null, e));
            }
        }

        #region private methods

        private void RaiseWritingCompleted(object sender, WritingCompletedEventArgs e)
        {
            // Copying the delegate first avoids a race with a handler unsubscribing between the
            // check and the call.
            WritingCompletedEventHandler handler = this.WritingCompleted;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        private void RaiseWritingProgressChanged(object sender, WritingProgressChangedEventArgs e)
        {
            WritingProgressChangedEventHandler handler = this.WritingProgressChanged;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        private void RaiseWritingCancelled(object sender, WritingCancelledEventArgs e)
        {
            WritingCancelledEventHandler handler = this.WritingCancelled;
            if (handler != null)
            {
                handler(sender, e);
            }
        }

        #endregion private methods
    }
}
