using LandeZa.OpticsPro.Interfaces.Progression;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// Runs and cancels a print session export, reporting progress.
    /// </summary>
    public interface IPrintSessionExporter
    {
        #region Properties

        /// <summary>
        /// Gets progression
        /// </summary>
        IProgression Progression { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Cancels export
        /// </summary>
        void Cancel();

        /// <summary>
        /// Launch print job
        /// </summary>
        void Print();
        #endregion
    }
}
