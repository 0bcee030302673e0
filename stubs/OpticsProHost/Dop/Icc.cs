// Stand-in for the host's Dop.Correction.ICC: the rendering intents, the ICC profile entry type,
// the persisted list of custom profiles (kept as XML in the string the module stores) and the
// view model of the profile combo box (the Empty entry is the "..." item that browses for a
// file; a browsed file is validated by the IccProfileValidating handler before it is added).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;
using System.Xml;
using System.Windows;

using Microsoft.Win32;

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
    /// <summary>
    /// A colour profile known by its file path. Empty (no path) is the "..." entry.
    /// </summary>
    [DataContract]
    public abstract class IccProfile<T> : IEquatable<T> where T : IccProfile<T>, new()
    {
        private static readonly T empty = new T { FilePath = string.Empty };

        public static T Empty
        {
            get { return empty; }
        }

        [DataMember]
        public string FilePath { get; set; }

        public bool Equals(T other)
        {
            return other != null && string.Equals(FilePath ?? string.Empty, other.FilePath ?? string.Empty, StringComparison.OrdinalIgnoreCase);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as T);
        }

        public override int GetHashCode()
        {
            return (FilePath ?? string.Empty).ToUpperInvariant().GetHashCode();
        }

        public override string ToString()
        {
            return string.IsNullOrEmpty(FilePath) ? "..." : FilePath;
        }
    }

    /// <summary>
    /// The custom profiles a module keeps; the derived module says where the list is stored.
    /// </summary>
    public abstract class IccProfilesCollectionBase<T> where T : IccProfile<T>, new()
    {
        private readonly object sync = new object();
        private List<T> profiles;

        protected abstract string SerializedProfiles { get; set; }

        public IList<T> Profiles
        {
            get
            {
                lock (sync)
                {
                    return Load().ToList();
                }
            }
        }

        /// <summary>
        /// Adds the profile (once) and stores the list.
        /// </summary>
        public void Add(T profile)
        {
            if (profile == null || string.IsNullOrEmpty(profile.FilePath))
            {
                throw new ArgumentException("A profile needs a file path", "profile");
            }

            lock (sync)
            {
                var list = Load();
                if (!list.Contains(profile))
                {
                    list.Add(profile);
                    Save(list);
                }
            }
        }

        private List<T> Load()
        {
            if (profiles == null)
            {
                profiles = Deserialize(SerializedProfiles);
            }

            return profiles;
        }

        private void Save(List<T> list)
        {
            var serializer = new DataContractSerializer(typeof(List<T>));
            var builder = new StringBuilder();
            using (var writer = XmlWriter.Create(builder))
            {
                serializer.WriteObject(writer, list);
            }

            SerializedProfiles = builder.ToString();
        }

        private static List<T> Deserialize(string serialized)
        {
            if (string.IsNullOrWhiteSpace(serialized))
            {
                return new List<T>();
            }

            try
            {
                var serializer = new DataContractSerializer(typeof(List<T>));
                using (var reader = XmlReader.Create(new StringReader(serialized)))
                {
                    var list = (List<T>)serializer.ReadObject(reader);
                    return list.Where(p => p != null && !string.IsNullOrEmpty(p.FilePath)).ToList();
                }
            }
            catch (SerializationException)
            {
                return new List<T>();
            }
            catch (XmlException)
            {
                return new List<T>();
            }
        }
    }
}

namespace Dop.Correction.ICC.ViewModel
{
    /// <summary>
    /// Validates a profile file; returns false with a message to show when it cannot be used.
    /// </summary>
    public delegate bool IccProfileValidatingHandler(string filepath, out string errorMessage);

    public class IccComboBoxViewModel<T> : GalaSoft.MvvmLight.ViewModelBase where T : IccProfile<T>, new()
    {
        private readonly IccProfilesCollectionBase<T> collection;
        private readonly T empty;
        private T selectedIccProfile;
        private string errorMessage;

        public IccComboBoxViewModel(IccProfilesCollectionBase<T> collection, T empty)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            this.collection = collection;
            this.empty = empty;
            AvailableIccProfiles = new ObservableCollection<T>();
            AvailableIccProfiles.Add(empty);
            foreach (var profile in collection.Profiles.Where(p => File.Exists(p.FilePath)))
            {
                AvailableIccProfiles.Add(profile);
            }

            selectedIccProfile = empty;
        }

        public event Action<T> SelectedIccProfileChanged;

        public event IccProfileValidatingHandler IccProfileValidating;

        /// <summary>
        /// The Empty entry first, then the stored profiles whose file still exists.
        /// </summary>
        public ObservableCollection<T> AvailableIccProfiles { get; private set; }

        /// <summary>
        /// The message of the last rejected profile file, or null.
        /// </summary>
        public string ErrorMessage
        {
            get { return errorMessage; }
            private set
            {
                errorMessage = value;
                RaisePropertyChanged(() => ErrorMessage);
            }
        }

        /// <summary>
        /// Selecting the Empty ("...") entry asks for a profile file first; a valid file is added
        /// and selected instead, otherwise Empty stays selected.
        /// </summary>
        public T SelectedIccProfile
        {
            get { return selectedIccProfile; }
            set
            {
                if (Equals(value, empty))
                {
                    var filepath = AskForProfileFile();
                    if (filepath != null && AddIccProfile(filepath))
                    {
                        return;
                    }
                }
                else if (Equals(value, selectedIccProfile))
                {
                    return;
                }

                selectedIccProfile = value;
                RaisePropertyChanged(() => SelectedIccProfile);
                var handler = SelectedIccProfileChanged;
                if (handler != null)
                {
                    handler(value);
                }
            }
        }

        /// <summary>
        /// Adds a profile file chosen by the user (the "..." entry) once it is validated, and
        /// selects it. Returns false when the file is rejected.
        /// </summary>
        public bool AddIccProfile(string filepath)
        {
            string message = null;
            var validating = IccProfileValidating;
            if (string.IsNullOrEmpty(filepath) || !File.Exists(filepath) || (validating != null && !validating(filepath, out message)))
            {
                ErrorMessage = message;
                if (!string.IsNullOrEmpty(message))
                {
                    MessageBox.Show(message, Path.GetFileName(filepath), MessageBoxButton.OK, MessageBoxImage.Warning);
                }

                return false;
            }

            ErrorMessage = null;
            var profile = new T { FilePath = filepath };
            collection.Add(profile);
            if (!AvailableIccProfiles.Contains(profile))
            {
                AvailableIccProfiles.Add(profile);
            }

            SelectedIccProfile = AvailableIccProfiles.First(p => p.Equals(profile));
            return true;
        }

        private static string AskForProfileFile()
        {
            var dialog = new OpenFileDialog
            {
                Filter = "ICC profiles (*.icc;*.icm)|*.icc;*.icm|All files (*.*)|*.*",
                CheckFileExists = true
            };
            return dialog.ShowDialog() == true ? dialog.FileName : null;
        }
    }
}
