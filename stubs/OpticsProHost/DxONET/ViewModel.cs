// Stand-in for the host's DxONET.ViewModel.ViewModelBase: the host's view model base, which is
// MvvmLight's (RaisePropertyChanged(() => Property), virtual Cleanup()).
namespace DxONET.ViewModel
{
    public abstract class ViewModelBase : GalaSoft.MvvmLight.ViewModelBase
    {
    }
}
