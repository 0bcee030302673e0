namespace LandeZa.OpticsPro.Export.Print.Views
{
    /// <summary>
    /// The print control of the export window; its data context is a
    /// <see cref="ViewModels.PrintControlViewModel"/>.
    /// </summary>
    public partial class PrintControl
    {
        public PrintControl()
        {
            InitializeComponent();
        }
    }
}
