/*
 * Exposes a single logger named "Print" as an extension on Log. The logger is fetched once when
 * the class initializes, and the receiver is never used.
 */
namespace LandeZa.OpticsPro.Export.Print.Utils
{
    #region Using Directives

    using DxONET.Logger;
    using DxONET.Logger.Extension;

    #endregion // Using Directives

    public static class PrintLogExtension
    {
        #region Constants

        private static readonly ILogger logger = LoggerManager.Instance.GetLogger("Print");

        #endregion // Constants

        #region Methods

        public static ILogger Print(this Log log)
        {
            return logger;
        }

        #endregion // Methods
    }
}
