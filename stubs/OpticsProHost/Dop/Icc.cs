// Stand-in for the host's Dop.Correction.ICC: the rendering intents, the ICC profile entry type,
// the base of the stored list of custom profiles and the view model of the profile combo box.
using System;
using System.Collections.ObjectModel;

using Dop.Correction.ICC.IccProfiles;

namespace Dop.Correction.ICC
{
    public enum RenderingIntent
    {
        Perceptual = 0,
        RelativeColorimetric = 1,
        Saturation = 2,
        AbsoluteColorimetric = 3
    }
}

namespace Dop.Correction.ICC.IccProfiles
{
    public abstract class IccProfile<T> where T : IccProfile<T>, new()
    {
        public static T Empty { get; private set; }

        public string FilePath { get; set; }
    }

    public abstract class IccProfilesCollectionBase<T> where T : IccProfile<T>, new()
    {
        protected abstract string SerializedProfiles { get; set; }
    }
}

namespace Dop.Correction.ICC.ViewModel
{
    public delegate bool IccProfileValidatingHandler(string filepath, out string errorMessage);

    public class IccComboBoxViewModel<T> : GalaSoft.MvvmLight.ViewModelBase where T : IccProfile<T>, new()
    {
        public IccComboBoxViewModel(IccProfilesCollectionBase<T> collection, T empty)
        {
        }

        public event Action<T> SelectedIccProfileChanged
        {
            add { }
            remove { }
        }

        public event IccProfileValidatingHandler IccProfileValidating
        {
            add { }
            remove { }
        }

        public ObservableCollection<T> AvailableIccProfiles { get; private set; }

        public T SelectedIccProfile { get; set; }
    }
}
