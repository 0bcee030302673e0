// Stand-in for the host's DxONET.UI.UI.Progress (legacy progress window model): a progression
// counting from 0 to Total with an error message, and the view model the progress window binds.
using DxONET.ViewModel;

namespace DxONET.UI.UI.Progress
{
    public interface IGenericProgression
    {
    }

    public class GenericProgression : IGenericProgression
    {
        public double Total { get; private set; }

        public double Current { get; private set; }

        public void SetMaximum(double total)
        {
        }

        public void Increment(double step)
        {
        }

        public void SetError(string message)
        {
        }
    }

    public class ProgressionViewModel : ViewModelBase
    {
        public ProgressionViewModel(IGenericProgression progression)
        {
        }

        public IGenericProgression Progression { get; private set; }

        public virtual string Subtitle { get; set; }
    }
}
