using System;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// The page count and current page of the legacy print progression.
    /// </summary>
    public interface IPrintProgression
    {
        #region Events

        /// <summary>
        /// Occurs when the current page or the page count changed; passes the current page, then
        /// the page count
        /// </summary>
        event Action<uint, uint> PageProgressionChanged;
        #endregion

        #region Properties

        /// <summary>
        /// Gets the page being printed (0 before the first page)
        /// </summary>
        uint CurrentPage { get; }

        /// <summary>
        /// Gets the number of pages to print
        /// </summary>
        uint PageCount { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Sets the number of pages to print
        /// </summary>
        void SetPageCount(uint total);

        /// <summary>
        /// Sets the page being printed
        /// </summary>
        void SetCurrentPage(uint currentPage);
        #endregion
    }
}
