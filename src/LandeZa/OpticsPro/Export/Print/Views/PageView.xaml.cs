namespace LandeZa.OpticsPro.Export.Print.Views
{
    /// <summary>
    /// A printed page; its data context is a <see cref="ViewModels.PageViewModel"/>.
    /// </summary>
    public partial class PageView
    {
        public PageView()
        {
            InitializeComponent();
        }
    }
}
