/*
 * Processing item with no behaviour beyond ProcessingItemBase. Its own type lets print work be
 * found in the processing queue by type, as CancelDocument does when it removes queued
 * PrintProcessingItem entries.
 */
using Dop.Processing;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.OutputSettings;
using LandeZa.OpticsPro.Interfaces.Processing;
using System.Collections.Generic;

namespace LandeZa.OpticsPro.Processing
{
    internal class PrintProcessingItem : ProcessingItemBase
    {
        #region Constructor

        internal PrintProcessingItem(IDopItem item, IEnumerable<IFileOutputSettings> outputSettings, ICorrectionSettings correctionSettings, IProcessingService processingService)
            : base(item, outputSettings, correctionSettings, processingService)
        {
        }

        #endregion
    }
}
