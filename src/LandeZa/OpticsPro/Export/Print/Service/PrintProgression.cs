/*
 * Tracks print progress on one scale split into two budgets: image processing gets
 * ImageProcessingRatio of Total, and page printing gets the rest. Each processed image adds
 * ProcessingStep and each printed page adds PrintPageStep. Both steps are recomputed whenever the
 * image count, page count or ratio changes, and Complete tops the value up to Total. Page counter
 * changes are announced through PageProgressionChanged, which the progression view model listens
 * to.
 */
using DxONET.Helpers;
using DxONET.UI.UI.Progress;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Processing;
using LandeZa.OpticsPro.Export.Print.Utils;
using System;
using System.Windows;
using System.Windows.Threading;
using LandeZa.OpticsPro.Export.Print.Properties;

namespace LandeZa.OpticsPro.Export.Print.Service
{
    internal class PrintProgression : GenericProgression, IPrintProgression
    {
        #region Constants

        /// <summary>
        /// Ratio changes smaller than this are ignored and do not recompute the steps.
        /// </summary>
        private const double Epsilon = 0.0001;

        #endregion

        #region Fields

        private uint imageCount;
        private uint pageCount;

        private double imageProcessingRatio;

        private string printingErrorMessage;
        private string processingErrorMessage;
        private string printingCancelledMessage;

        #endregion

        #region Constructor

        public PrintProgression()
        {
            // With a running application, the localized messages are read asynchronously on the
            // dispatcher. The fields are therefore set when that action runs, not when the
            // constructor returns.
            if (Application.Current != null)
            {
                DispatcherHelper.DispatchAsync(() =>
                {
                    printingErrorMessage = Resources.PrintingErrorMessage;
                    processingErrorMessage = Resources.PrintingProcessingError;
                    printingCancelledMessage = Resources.PrintingWasCancelled;
                }, DispatcherPriority.Normal);
            }
            else
            {
                printingErrorMessage = Resources.PrintingErrorMessage;
                processingErrorMessage = Resources.PrintingProcessingError;
                printingCancelledMessage = Resources.PrintingWasCancelled;
            }

            CurrentPage = 0;
            // Counts start at 1 so the first step computation divides by a non-zero value.
            pageCount = 1;
            imageCount = 1;

            imageProcessingRatio = 0.5;

            SetMaximum(100);

            // If Total is 100, a ratio of 0.5 with both counts at 1 gives each step a value of 50.
            ComputeStepsAndReadjustProgression();
        }

        #endregion

        public event Action<uint, uint> PageProgressionChanged;

        #region IPrintProgression Implementations

        public double ProcessingStep { get; private set; }
        public double PrintPageStep { get; private set; }

        public uint CurrentPage { get; private set; }

        public uint PageCount
        {
            get
            {
                return pageCount;
            }
            private set
            {
                // Steps are recomputed only on a real change. SetPageCount still raises the event
                // when the count is unchanged.
                if (value != pageCount)
                {
                    pageCount = value;
                    ComputeStepsAndReadjustProgression();
                }
            }
        }

        public uint ImageCount
        {
            get
            {
                return imageCount;
            }
            set
            {
                if (value != imageCount)
                {
                    imageCount = value;
                    ComputeStepsAndReadjustProgression();
                }
            }
        }

        public double ImageProcessingRatio
        {
            get
            {
                return imageProcessingRatio;
            }
            set
            {
                if (!MathHelper.IsEqualTo(imageProcessingRatio, value, Epsilon))
                {
                    imageProcessingRatio = value;
                    ComputeStepsAndReadjustProgression();
                }
            }
        }

        private double PagePrintRatio
        {
            get
            {
                return 1.0 - ImageProcessingRatio;
            }
        }

        public void SetPageCount(uint total)
        {
            PageCount = total;
            RaisePageProgressionChanged(CurrentPage, PageCount);
        }

        public void SetCurrentPage(uint currentPage)
        {
            CurrentPage = currentPage;
            RaisePageProgressionChanged(CurrentPage, PageCount);
        }

        public void IncrementPageWithRatio(double progress)
        {
            IncrementPageWithRatio(1, progress);
        }

        /// <summary>
        /// Adds the caller's progress amount directly instead of PrintPageStep.
        /// </summary>
        public void IncrementPageWithRatio(uint count, double progress)
        {
            IncrementPageInternal(count);
            Increment(progress);
        }

        public void SetProcessingStep(double step)
        {
            // A step set here lasts only until the next count or ratio change recomputes it.
            ProcessingStep = step;
        }

        public void SetPrintPageStep(double step)
        {
            PrintPageStep = step;
        }

        public void IncrementProcessed()
        {
            Increment(ProcessingStep);
        }

        public void IncrementPage()
        {
            IncrementPage(1);
        }

        public void IncrementPage(uint count)
        {
            IncrementPageInternal(count);

            // The step is added only while pages remain, so the last page adds nothing and
            // Complete supplies the remainder. With 3 pages, pages 1 and 2 each add PrintPageStep
            // and page 3 adds none.
            if (CurrentPage < PageCount)
            {
                Increment(PrintPageStep);
            }
        }

        public void Complete()
        {
            Increment(Total - Current);
        }

        public void SetError(ErrorType errorType, string exceptionMessage)
        {
            // ProcessingError and PrintingError each pick their own message, and any other error
            // type gets the cancellation message. The exception text is passed as the first format
            // argument.
            string pattern = errorType == ErrorType.ProcessingError ? processingErrorMessage : errorType == ErrorType.PrintingError ? printingErrorMessage : printingCancelledMessage;
            var message = string.Format(pattern, exceptionMessage);
            SetError(message);
        }

        #endregion

        #region Private Methods

        private void ComputeStepsAndReadjustProgression()
        {
            // The division is done in floating point, so a count of zero yields an infinite or NaN
            // step rather than an exception.
            ProcessingStep = (Total * ImageProcessingRatio) / ImageCount;
            PrintPageStep = (Total * PagePrintRatio) / PageCount;
        }

        private void IncrementPageInternal(uint count)
        {
            CurrentPage += count;
            RaisePageProgressionChanged(CurrentPage, PageCount);
        }

        private void RaisePageProgressionChanged(uint current, uint total)
        {
            // The handler is copied to a local so an unsubscribe between the null check and the
            // call cannot leave a null delegate.
            var handler = PageProgressionChanged;

            if (handler != null)
            {
                handler(current, total);
            }
        }

        #endregion
    }
}
