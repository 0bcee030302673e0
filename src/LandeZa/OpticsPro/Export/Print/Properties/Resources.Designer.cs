namespace LandeZa.OpticsPro.Export.Print.Properties
{
    #region Using Directives

    using System.Globalization;
    using System.Resources;

    #endregion // Using Directives

    /// <summary>
    /// Strongly typed access to the strings of Resources.resx, looked up in the current UI culture.
    /// </summary>
    internal class Resources
    {
        #region Fields

        private static ResourceManager resourceManager;

        #endregion // Fields

        #region Properties

        /// <summary>
        /// Gets the resource manager of this assembly's Properties.Resources strings.
        /// </summary>
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceManager == null)
                {
                    resourceManager = new ResourceManager("LandeZa.OpticsPro.Export.Print.Properties.Resources", typeof(Resources).Assembly);
                }

                return resourceManager;
            }
        }

        /// <summary>
        /// Gets or sets the culture used for the look-ups; null means the current UI culture.
        /// </summary>
        internal static CultureInfo Culture { get; set; }

        /// <summary>
        /// Looks up a string like "cm".
        /// </summary>
        internal static string Cm
        {
            get
            {
                return ResourceManager.GetString("Cm", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "in".
        /// </summary>
        internal static string In
        {
            get
            {
                return ResourceManager.GetString("In", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "mm".
        /// </summary>
        internal static string Mm
        {
            get
            {
                return ResourceManager.GetString("Mm", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "pc".
        /// </summary>
        internal static string Pc
        {
            get
            {
                return ResourceManager.GetString("Pc", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "pt".
        /// </summary>
        internal static string Pt
        {
            get
            {
                return ResourceManager.GetString("Pt", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "The selected file is not a valid ICC profile.".
        /// </summary>
        internal static string InvalidIccProfile
        {
            get
            {
                return ResourceManager.GetString("InvalidIccProfile", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "No compatible printer is selected.".
        /// </summary>
        internal static string NoCompatiblePrinters
        {
            get
            {
                return ResourceManager.GetString("NoCompatiblePrinters", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "No printer is installed.".
        /// </summary>
        internal static string NoPrinters
        {
            get
            {
                return ResourceManager.GetString("NoPrinters", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "This font is not supported.".
        /// </summary>
        internal static string NotSupportedFont
        {
            get
            {
                return ResourceManager.GetString("NotSupportedFont", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "Cancelling the print job...".
        /// </summary>
        internal static string PrintCancelling
        {
            get
            {
                return ResourceManager.GetString("PrintCancelling", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "Printing".
        /// </summary>
        internal static string PrintProgressTitle
        {
            get
            {
                return ResourceManager.GetString("PrintProgressTitle", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "Printing page {0} of {1}".
        /// </summary>
        internal static string PrintProgressMessage
        {
            get
            {
                return ResourceManager.GetString("PrintProgressMessage", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "Print".
        /// </summary>
        internal static string PrintWindowTitle
        {
            get
            {
                return ResourceManager.GetString("PrintWindowTitle", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "The printing failed: {0}".
        /// </summary>
        internal static string PrintingErrorMessage
        {
            get
            {
                return ResourceManager.GetString("PrintingErrorMessage", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "An image could not be prepared for printing: {0}".
        /// </summary>
        internal static string PrintingProcessingError
        {
            get
            {
                return ResourceManager.GetString("PrintingProcessingError", Culture);
            }
        }

        /// <summary>
        /// Looks up a string like "The printing was cancelled. {0}".
        /// </summary>
        internal static string PrintingWasCancelled
        {
            get
            {
                return ResourceManager.GetString("PrintingWasCancelled", Culture);
            }
        }

        #endregion // Properties
    }
}
