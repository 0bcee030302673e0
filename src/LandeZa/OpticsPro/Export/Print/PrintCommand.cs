/*
 * Ctrl+P command that opens the print dialog for the current selection. When it runs, it asks the
 * selection manager for the selected supported items, has the print service wrap them in a new
 * print session, and shows the modal print window for that session. The command is enabled only
 * while at least one such item is selected.
 */
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using System;
using System.ComponentModel.Composition;
using DxONET.Extensibility.Attributes;
using DxONET.UI.Commands;
using System.Windows.Input;
using System.Linq;

namespace LandeZa.OpticsPro.Export.Print
{
    [ExportModuleType("PrintCommand", typeof(BaseCommand))]
    public class PrintCommand : BaseCommand
    {
        #region Fields

        private readonly IDopSelectionManager selectionManager;
        private readonly IPrintService printService;

        #endregion

        /// <summary>
        /// The base constructor binds the command to Control+P. Both dependencies are required and
        /// are checked before they are stored.
        /// </summary>
        [ImportingConstructor]
        public PrintCommand(IPrintService printService, IDopSelectionManager selectionManager)
            : base(Key.P, ModifierKeys.Control)
        {
            if (printService == null)
            {
                throw new ArgumentNullException("printService");
            }

            if (selectionManager == null)
            {
                throw new ArgumentNullException("selectionManager");
            }

            this.printService = printService;
            this.selectionManager = selectionManager;
        }

        #region Base Command Implementation

        protected override void ExecutedRoutedEvent(object sender, ExecutedRoutedEventArgs e)
        {
            // The selection is read when the command runs, so each run prints whatever is selected
            // at that moment.
            IPrintSession printSession = printService.CreatePrintSession(selectionManager.SelectedSupportedItems);
            printService.ShowPrintWindow(printSession);
        }

        protected override void CanExecuteRoutedEvent(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = selectionManager.SelectedSupportedItems.Any();
        }

        #endregion
    }
}
