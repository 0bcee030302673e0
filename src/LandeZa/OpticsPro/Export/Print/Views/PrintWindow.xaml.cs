/*
 * Code-behind of the print dialog. It implements IPrintWindow by forwarding to the window's own
 * members. It listens on Messenger for dialog and close messages whose token is its current data
 * context, and re-registers whenever the data context changes. On close it unregisters and calls
 * Cleanup on a ViewModelBase data context.
 */
using DxONET.UI;
using DxONET.UI.Mvvm;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using DxONET.UI.Commands;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Windows;
using LandeZa.OpticsPro.Export.Print.Properties;
using DxONET.ViewModel;

namespace LandeZa.OpticsPro.Export.Print.Views
{
public partial class PrintWindow : IPrintWindow
{
    #region Constructor

    public PrintWindow()
    {
        InitializeComponent();
        DataContextChanged += OnDataContextChanged;
    }

    #endregion

    #region IPrintWindow Implementations

    bool? IPrintWindow.ShowDialog()
    {
        return ShowDialog();
    }

    Window IPrintWindow.Owner
    {
        get { return Owner; }
        set { Owner = value; }
    }

    WindowStartupLocation IPrintWindow.WindowStartupLocation
    {
        get { return WindowStartupLocation; }
        set { WindowStartupLocation = value; }
    }

    object IPrintWindow.DataContext
    {
        get { return DataContext; }
        set { DataContext = value; }
    }

    #endregion

    #region Override

    protected override void OnClosed(EventArgs e)
    {
        // Handlers are detached first so no message or data context change reaches a closed
        // window. The view model's Cleanup comes last.
        DataContextChanged -= OnDataContextChanged;
        base.OnClosed(e);
        UnregisterEvents();

        // cleanup printer settings
        ViewModelBase viewModel = DataContext as ViewModelBase;

        if (viewModel != null)
        {
            viewModel.Cleanup();
        }
    }

    #endregion

    #region Events

    private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
        // Unregistering before registering keeps a single registration per message type when the
        // data context is replaced.
        UnregisterEvents();
        RegisterEvents(e.NewValue);
    }

    private void RegisterEvents(object dataContext)
    {
        // close window
        // (the view model sends DialogMessage, which derives from LandeZaDialogMessage)
        Messenger.Default.Register<LandeZaDialogMessage>(this, dataContext, true, ShowMessageBox);
        Messenger.Default.Register<CloseWindowMessage>(this, dataContext, CloseDialog);
    }

    private void UnregisterEvents()
    {
        Messenger.Default.Unregister<LandeZaDialogMessage>(this, ShowMessageBox);
        Messenger.Default.Unregister<CloseWindowMessage>(this, CloseDialog);
    }

    private void ShowMessageBox(LandeZaDialogMessage message)
    {
        LandeZaMessageBoxResult result = LandeZaMessageBox.Show(this, message.Content, Properties.Resources.PrintWindowTitle, message.Button, message.Icon);
        // The message's callback receives the button the user chose.
        message.ProcessCallback(result);
    }

    private void CloseDialog(CloseWindowMessage message)
    {
        // The result carried by the message becomes the dialog result, and Close is run through
        // the window's dispatcher.
        DialogResult = message.DialogResult;
        Dispatcher.Invoke(new Action(Close));
    }

    #endregion
}
}
