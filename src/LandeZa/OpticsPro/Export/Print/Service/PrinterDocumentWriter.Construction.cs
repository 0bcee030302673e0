namespace LandeZa.OpticsPro.Export.Print.Service
{
    using System;
    using System.Printing;
    using System.Windows.Documents.Serialization;
    using System.Windows.Xps;

    /// <summary>
    /// Creation half of the <code>XpsDocumentWriter</code> wrapper: it opens the writer on a print
    /// queue and hands the writer's events and print ticket requests on.
    /// </summary>
    public partial class PrinterDocumentWriter
    {
        #region fields

        /// <summary>
        /// The ticket given with the document, handed to the writer whenever it asks for one
        /// </summary>
        private PrintTicket requiredPrintTicket;

        #endregion fields

        #region constructors

        /// <summary>
        /// Initializes a new instance of the PrinterDocumentWriter class that spools to a print queue
        /// </summary>
        /// <param name="printQueue">The queue the document is written to</param>
        public PrinterDocumentWriter(PrintQueue printQueue)
        {
            if (printQueue == null)
            {
                throw new ArgumentNullException("printQueue");
            }

            this.printQueue = printQueue;
            this.documentWriter = PrintQueue.CreateXpsDocumentWriter(printQueue);

            // The writer's own events reach the subscribers of this wrapper with this wrapper as
            // sender.
            this.documentWriter.WritingProgressChanged += (sender, e) => this.RaiseWritingProgressChanged(this, e);
            this.documentWriter.WritingCompleted += (sender, e) => this.RaiseWritingCompleted(this, e);
            this.documentWriter.WritingCancelled += (sender, e) => this.RaiseWritingCancelled(this, e);
            this.documentWriter.WritingPrintTicketRequired += this.OnWritingPrintTicketRequired;
        }

        #endregion constructors

        #region private methods

        /// <summary>
        /// Keeps the ticket of the document, so that the job, the document and every page are
        /// written with its page size, orientation and resolution when the writer asks for a ticket.
        /// </summary>
        /// <param name="printTicket">The ticket of the document; null leaves the queue's ticket</param>
        private void ReassignPrintTicketOnDemand(PrintTicket printTicket)
        {
            this.requiredPrintTicket = printTicket;
        }

        private void OnWritingPrintTicketRequired(object sender, WritingPrintTicketRequiredEventArgs e)
        {
            if (this.requiredPrintTicket != null)
            {
                e.CurrentPrintTicket = this.requiredPrintTicket;
            }
        }

        #endregion private methods
    }
}
