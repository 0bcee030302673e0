// Stand-in for the host's DxONET.UI.UI.Progress (legacy progress window model): a progression
// counting from 0 to Total with an error message, and the view model the progress window binds.
using System;

using DxONET.ViewModel;

namespace DxONET.UI.UI.Progress
{
    public interface IGenericProgression
    {
        event Action<IGenericProgression> ProgressionChanged;

        double Total { get; }

        double Current { get; }

        bool HasError { get; }

        string ErrorMessage { get; }
    }

    public class GenericProgression : IGenericProgression
    {
        private readonly object sync = new object();

        public event Action<IGenericProgression> ProgressionChanged;

        public double Total { get; private set; }

        public double Current { get; private set; }

        public bool HasError { get; private set; }

        public string ErrorMessage { get; private set; }

        public void SetMaximum(double total)
        {
            lock (sync)
            {
                Total = Math.Max(0, total);
                Current = Math.Min(Current, Total);
            }

            RaiseProgressionChanged();
        }

        /// <summary>
        /// Adds the step to Current, never past Total.
        /// </summary>
        public void Increment(double step)
        {
            lock (sync)
            {
                Current = Math.Max(0, Math.Min(Total, Current + step));
            }

            RaiseProgressionChanged();
        }

        public void SetError(string message)
        {
            lock (sync)
            {
                HasError = true;
                ErrorMessage = message;
            }

            RaiseProgressionChanged();
        }

        private void RaiseProgressionChanged()
        {
            var handler = ProgressionChanged;
            if (handler != null)
            {
                handler(this);
            }
        }
    }

    public class ProgressionViewModel : ViewModelBase
    {
        private string title;
        private string subtitle;

        public ProgressionViewModel(IGenericProgression progression)
        {
            if (progression == null)
            {
                throw new ArgumentNullException("progression");
            }

            Progression = progression;
            Progression.ProgressionChanged += OnProgressionChanged;
        }

        public IGenericProgression Progression { get; private set; }

        public string Title
        {
            get { return title; }
            set
            {
                if (value != title)
                {
                    title = value;
                    RaisePropertyChanged(() => Title);
                }
            }
        }

        public virtual string Subtitle
        {
            get { return subtitle; }
            set
            {
                if (value != subtitle)
                {
                    subtitle = value;
                    RaisePropertyChanged(() => Subtitle);
                }
            }
        }

        public double Percent
        {
            get { return Progression.Total > 0 ? 100.0 * Progression.Current / Progression.Total : 0; }
        }

        public string ErrorMessage
        {
            get { return Progression.ErrorMessage; }
        }

        public override void Cleanup()
        {
            Progression.ProgressionChanged -= OnProgressionChanged;
            base.Cleanup();
        }

        private void OnProgressionChanged(IGenericProgression sender)
        {
            RaisePropertyChanged(() => Percent);
            RaisePropertyChanged(() => ErrorMessage);
        }
    }
}
