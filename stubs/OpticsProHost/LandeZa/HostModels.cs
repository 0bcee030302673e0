// Stand-in for the host application's own implementations of the contracts the plug-in imports
// (LandeZa.OpticsPro.Models): a catalogue item over an image file, the selection manager, the
// product description and the correction settings service, exported to MEF as the host would.
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.IO;
using System.Linq;

using DxONET.CorrectionEngine.Settings.Interfaces;

using LandeZa.OpticsPro.Interfaces;

namespace LandeZa.OpticsPro.Models
{
    public sealed class DopItemSource : IDopItemSource
    {
        public DopItemSource(string filePath)
        {
            FilePath = filePath;
            Name = Path.GetFileNameWithoutExtension(filePath ?? string.Empty);
        }

        public string Name { get; private set; }

        public string FilePath { get; private set; }
    }

    public sealed class DopItem : IDopItem
    {
        public DopItem(string filePath, ImageRotation rotation = ImageRotation.None)
        {
            Source = new DopItemSource(filePath);
            Rotation = rotation;
        }

        public ImageRotation Rotation { get; set; }

        public IDopItemSource Source { get; private set; }
    }

    public sealed class DopList : IDopList
    {
        public DopList(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    [Export(typeof(IDopSelectionManager))]
    [PartCreationPolicy(CreationPolicy.Shared)]
    public sealed class DopSelectionManager : IDopSelectionManager
    {
        private readonly object sync = new object();
        private IDopList currentList = new DopList(string.Empty);
        private List<IDopItem> selectedItems = new List<IDopItem>();

        public event EventHandler<CurrentListChangedEventArgs> CurrentListChanged;

        public IDopList CurrentList
        {
            get { return currentList; }
        }

        public IEnumerable<IDopItem> SelectedSupportedItems
        {
            get
            {
                lock (sync)
                {
                    return selectedItems.Where(i => i.Source != null && !string.IsNullOrEmpty(i.Source.FilePath)).ToList();
                }
            }
        }

        /// <summary>
        /// Opens a list; its selection starts empty.
        /// </summary>
        public void OpenList(IDopList list)
        {
            IDopList previous;
            lock (sync)
            {
                previous = currentList;
                currentList = list ?? new DopList(string.Empty);
                selectedItems = new List<IDopItem>();
            }

            var handler = CurrentListChanged;
            if (handler != null)
            {
                handler(this, new CurrentListChangedEventArgs(previous, list));
            }
        }

        public void Select(IEnumerable<IDopItem> items)
        {
            lock (sync)
            {
                selectedItems = (items ?? Enumerable.Empty<IDopItem>()).ToList();
            }
        }
    }

    [Export(typeof(IDopProductDescription))]
    [PartCreationPolicy(CreationPolicy.Shared)]
    public sealed class DopProductDescription : IDopProductDescription
    {
        public string ProductName
        {
            get { return "LandeZa OpticsPro"; }
        }
    }

    [Export(typeof(ICorrectionSettingsService))]
    [PartCreationPolicy(CreationPolicy.Shared)]
    public sealed class CorrectionSettingsService : ICorrectionSettingsService
    {
    }
}
