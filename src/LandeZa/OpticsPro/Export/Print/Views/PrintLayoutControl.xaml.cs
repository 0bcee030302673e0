namespace LandeZa.OpticsPro.Export.Print.Views
{
    /// <summary>
    /// The print settings and page preview, held by the print window and the export control.
    /// </summary>
    public partial class PrintLayoutControl
    {
        public PrintLayoutControl()
        {
            InitializeComponent();
        }
    }
}
