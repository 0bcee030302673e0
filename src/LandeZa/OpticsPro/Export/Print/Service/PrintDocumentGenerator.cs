/*
 * Document generator for printing whose page bitmaps come from a CorrectedBitmapProviderFactory
 * over the session's print files folder; everything else is inherited from DocumentGenerator.
 */
namespace LandeZa.OpticsPro.Export.Print.Service
{
    #region Using Directives

    using LandeZa.OpticsPro.Export.Print.BitmapProviders;
    using LandeZa.OpticsPro.Export.Print.Interfaces;

    #endregion // Using Directives

    internal class PrintDocumentGenerator : DocumentGenerator
    {
        #region Constructors

        public PrintDocumentGenerator(IPrintSession printSession)
            : base(printSession, new CorrectedBitmapProviderFactory(printSession.SessionPrintFilesFolder))
        {
        }

        #endregion // Constructors
    }
}
