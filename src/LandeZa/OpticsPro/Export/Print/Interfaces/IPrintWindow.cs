using System.Windows;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// The print window as the print service sees it.
    /// </summary>
    public interface IPrintWindow
    {
        #region Properties

        /// <summary>
        /// Gets or sets the window that owns the print window
        /// </summary>
        Window Owner { get; set; }

        /// <summary>
        /// Gets or sets where the window opens
        /// </summary>
        WindowStartupLocation WindowStartupLocation { get; set; }

        /// <summary>
        /// Gets or sets the view model of the window
        /// </summary>
        object DataContext { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Shows the window as a modal dialog
        /// </summary>
        /// <returns>The dialog result, true when the user asked to print</returns>
        bool? ShowDialog();
        #endregion
    }
}
