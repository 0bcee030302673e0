/*
 * Adapts a print progression for the progress display. It exposes the current page and page count,
 * formats them into the subtitle, and turns the progression's PageProgressionChanged event into
 * property change notifications. The event is subscribed in the constructor and released only in
 * Cleanup, which must be called for the progression to stop holding this view model.
 */
using DxONET.Helpers;
using DxONET.UI;
using DxONET.UI.UI.Progress;
using DxONET.ViewModel;
using LandeZa.OpticsPro.Export.Print.Interfaces;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    public sealed class PrintProgressionViewModel : ProgressionViewModel
    {
        #region Fields

        private string subtitle;

        #endregion

        #region Constructor

        public PrintProgressionViewModel(IPrintProgression progression)
            : base((IGenericProgression)progression)
        {
            ((IPrintProgression)Progression).PageProgressionChanged += OnPageProgressionChanged;
        }

        #endregion

        #region Properties

        public uint PageCount
        {
            get
            {
                return ((IPrintProgression)Progression).PageCount;
            }
            set
            {
                // SetPageCount raises PageProgressionChanged, which re-enters
                // OnPageProgressionChanged. By then the values already match, so the setters do
                // nothing further and no loop occurs.
                if (value != PageCount)
                {
                    ((IPrintProgression)Progression).SetPageCount(value);

                    RaisePropertyChanged(() => PageCount);
                }
            }
        }

        public uint CurrentPage
        {
            get
            {
                return ((IPrintProgression)Progression).CurrentPage;
            }
            set
            {
                if (value != CurrentPage)
                {
                    ((IPrintProgression)Progression).SetCurrentPage(value);
                    RaisePropertyChanged(() => CurrentPage);
                }
            }
        }

        public override string Subtitle
        {
            get
            {
                if (!string.IsNullOrEmpty(subtitle))
                {
                    // The stored pattern gets the current page (at least 1) and the page count.
                    // Before the first page of a 5-page job, the arguments are 1 and 5. A null or
                    // empty pattern gives an empty subtitle.
                    return string.Format(subtitle, CurrentPage > 0 ? CurrentPage : 1, PageCount);
                }

                return string.Empty;
            }
            set
            {
                if (value != subtitle)
                {
                    subtitle = value;
                    this.RaisePropertyChanged(() => Subtitle);
                }
            }
        }

        #endregion

        #region Base Class Implementation

        public override void Cleanup()
        {
            base.Cleanup();

            ((IPrintProgression)Progression).PageProgressionChanged -= OnPageProgressionChanged;
        }

        #endregion

        #region Private Method

        private void OnPageProgressionChanged(uint current, uint total)
        {
            CurrentPage = current;
            PageCount = total;
            // Subtitle is raised separately because its text depends on both values.
            RaisePropertyChanged(() => Subtitle);
        }

        #endregion
    }
}
