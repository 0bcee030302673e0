using System;
using DxONET.ViewModel;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Export.Print.Icc;
using Dop.Correction.ICC;
using Dop.Correction.ICC.ViewModel;
using DxONET.CorrectionEngine.Color;
using System.Windows;
using System.Windows.Threading;
using System.Linq;
using Dop.Correction.ICC.IccProfiles;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    /// <summary>
    /// The color management viewmodel.
    /// </summary>
    public class ColorManagementViewModel : ViewModelBase
    {
        #region Fields

        private readonly IColorManagementSettings model;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="LandeZa.OpticsPro.Export.Print.ViewModels.ColorManagementViewModel"/> class.
        /// </summary>
        /// <param name="colorManagementSettings">The color management model.</param>
        public ColorManagementViewModel(IColorManagementSettings colorManagementSettings)
		{
            if (colorManagementSettings == null)
            {
                throw new ArgumentNullException(nameof(colorManagementSettings));
            }

            this.model = colorManagementSettings;

            // The profile list comes from a shared module obtained through the service locator;
            // Empty is passed as the combo's placeholder entry.
            var collection = DxONET.Extensibility.ServiceLocatorHelperExtension.ServiceLocator(DxONET.Extensibility.Services.Helper).GetModule<PrintIccProfilesCollection>();
            this.IccComboBoxViewModel = new IccComboBoxViewModel<PrintIccProfile>(collection, PrintIccProfile.Empty);
            // Handlers must be attached before the first selection so that the chosen profile path
            // is written back to the model.
            this.RegisterIccComboBoxViewModel();
            // No selector is shown at construction; if the saved custom profile cannot be found,
            // the mode falls back to printer-managed.
            this.SelectIccProfile(showIccSelectorIfRequired: false);
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Cleanup method.
        /// </summary>
        public override void Cleanup()
        {
            this.UnregisterIccComboBoxViewModel();
            base.Cleanup();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the selected color management mode.
        /// </summary>
        /// <value>The selected color management mode.</value>
        public ColorManagementMode SelectedColorManagementMode
        {
            get
            {
                // Two enums share the name ColorManagementMode; this cast relies on their
                // underlying values lining up.
                return (ColorManagementMode)this.model.SelectedColorManagementMode;
            }
            set
            {
                this.model.SelectedColorManagementMode = (LandeZa.OpticsPro.Export.Print.Interfaces.Models.ColorManagementMode)value;

                if (this.SelectedColorManagementMode == ColorManagementMode.CustomIccProfile)
                {
                    this.SelectIccProfile(showIccSelectorIfRequired: true);

                    // If the user backed out of choosing a profile, the switch back is posted to
                    // the dispatcher so the binding that set CustomIccProfile finishes first and
                    // the combo then shows the reverted value.
                    if (PrintIccProfile.Empty.Equals(this.IccComboBoxViewModel.SelectedIccProfile))
                    {
                        Dispatcher.CurrentDispatcher.BeginInvoke(new Action(() =>
                        {
                            this.SelectedColorManagementMode = ColorManagementMode.ManagedByPrinter;
                        } ));
                    }
                }

                this.RaisePropertyChanged(() => this.SelectedColorManagementMode);
                this.RaisePropertyChanged(() => this.CustomIccVisibility);
            }
        }

        /// <summary>
        /// Gets the custom icc visibility.
        /// </summary>
        /// <value>The custom icc visibility.</value>
        public Visibility CustomIccVisibility
        {
            get
            {
                // The custom ICC controls are shown only in custom-profile mode.
                return (this.SelectedColorManagementMode != ColorManagementMode.CustomIccProfile) 
                    ? Visibility.Collapsed : Visibility.Visible;
            }
        }

        /// <summary>
        /// Gets the icc combo box viewmodel.
        /// </summary>
        /// <value>The icc combo box viewmodel.</value>
        public IccComboBoxViewModel<PrintIccProfile> IccComboBoxViewModel
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the selected custom rendering intent.
        /// </summary>
        /// <value>The selected custom rendering intent.</value>
        public RenderingIntent SelectedCustomRenderingIntent
        {
            get
            {
                return this.model.CustomRenderingIntent;
            }
            set
            {
                this.model.CustomRenderingIntent = value;
                this.RaisePropertyChanged(() => this.SelectedCustomRenderingIntent);
            }
        }

        /// <summary>
        /// Gets or sets the sharpness.
        /// </summary>
        /// <value>The sharpness.</value>
        public int Sharpness
        {
            get
            {
                // The model stores sharpness at three times the UI scale; integer division
                // truncates, so a model value of 7 shows as 2.
                return this.model.Sharpness / 3;
            }
            set
            {
                // Writes scale back up, so only multiples of 3 reach the model from here; an
                // unchanged value raises no notification.
                value *= 3; 
                if (value != this.model.Sharpness)
                {
                    this.model.Sharpness = value;
                    this.RaisePropertyChanged(() => this.Sharpness);
                }
            }
        }

        /// <summary>
        /// Gets the minimum sharpness.
        /// </summary>
        /// <value>The minimum sharpness.</value>
        public int MinSharpness
        {
            get
            {
                // Bounds and default use the same divide-by-3 mapping as Sharpness so the slider
                // range matches its value.
                return this.model.MinSharpness / 3;
            }
        }

        /// <summary>
        /// Gets the maximum sharpness.
        /// </summary>
        /// <value>The maximum sharpness.</value>
        public int MaxSharpness
        {
            get
            {
                return this.model.MaxSharpness / 3;
            }
        }

        /// <summary>
        /// Gets the default sharpness.
        /// </summary>
        /// <value>The default sharpness.</value>
        public int DefaultSharpness
        {
            get
            {
                return this.model.DefaultSharpness / 3;
            }
        }

        #endregion

        #region Methods

        private void RegisterIccComboBoxViewModel()
        {
            this.IccComboBoxViewModel.SelectedIccProfileChanged += this.SelectedIccProfileChanged;
            this.IccComboBoxViewModel.IccProfileValidating += this.ValidateIccProfile;
        }

        private void UnregisterIccComboBoxViewModel()
        {
            this.IccComboBoxViewModel.SelectedIccProfileChanged -= this.SelectedIccProfileChanged;
            this.IccComboBoxViewModel.IccProfileValidating -= this.ValidateIccProfile;
        }

        private void SelectIccProfile(bool showIccSelectorIfRequired)
        {
            if (this.SelectedColorManagementMode == ColorManagementMode.CustomIccProfile)
            {
                // The saved profile is found by file path; a path that no longer matches any
                // listed profile yields null.
                var selectedprofile = this.IccComboBoxViewModel.AvailableIccProfiles.FirstOrDefault(
                    iccProfile => iccProfile.FilePath == this.model.CustomProfileFilepath);

                if ((selectedprofile == null) || PrintIccProfile.Empty.Equals(selectedprofile))
                {
                    // The saved profile is not available
                    // Or the "..." option is selected
                    if (showIccSelectorIfRequired)
                    {
                        // Select the first custom profile, if any, otherwise show the selector
                        if (this.IccComboBoxViewModel.AvailableIccProfiles.Count > 1)
                        {
                            // Index 0 is taken to be the Empty placeholder, so index 1 is the
                            // first real profile.
                            this.IccComboBoxViewModel.SelectedIccProfile = this.IccComboBoxViewModel.AvailableIccProfiles[1];
                        }
                        else
                        {
                            // Selecting Empty, the "..." entry, lets the combo open its file
                            // selector.
                            this.IccComboBoxViewModel.SelectedIccProfile = PrintIccProfile.Empty;
                        }
                    }
                    else
                    {
                        // Without user interaction a missing profile cannot be resolved, so
                        // printer-managed mode is used instead.
                        this.SelectedColorManagementMode = ColorManagementMode.ManagedByPrinter;
                    }
                }
                else
                {
                    this.IccComboBoxViewModel.SelectedIccProfile = selectedprofile;
                }
            }
        }

        /// <summary>
        /// Called when the selected icc profile changed.
        /// </summary>
        /// <param name="iccProfile">The profile.</param>
        private void SelectedIccProfileChanged(PrintIccProfile iccProfile)
        {
            // A list holding only the placeholder means no usable profile exists, so the mode
            // drops back to printer-managed and the path is left unchanged.
            if (this.IccComboBoxViewModel.AvailableIccProfiles.Count == 1 && PrintIccProfile.Empty.Equals(this.IccComboBoxViewModel.AvailableIccProfiles[0]))
            {
                /*
                 * If only the Empty Icc profile is available, then fallback to an another color type (manage by Printer)
                 */
                this.SelectedColorManagementMode = ColorManagementMode.ManagedByPrinter;
                return;
            }

            // Only a real selection is stored, so the saved path survives fallbacks.
            this.model.CustomProfileFilepath = iccProfile.FilePath;
        }

        /// <summary>
        /// Validates the icc profile.
        /// </summary>
        /// <returns><c>true</c>, if icc profile was valid, <c>false</c> otherwise.</returns>
        /// <param name="filepath">The profile filepath.</param>
        /// <param name="errormessage">The associated resource message.</param>
        private bool ValidateIccProfile(string filepath, out string errormessage)
        {
            bool isvalid = false;

            try
            {
                // The profile is opened only to check it and disposed right away. Link-class
                // profiles are rejected because they do not describe a single device.
                using (ColorSpace iccProfile = new ColorSpace(filepath))
                {
                    isvalid = iccProfile.IsValid && iccProfile.Class != DxONET.CorrectionEngine.Interfaces.Color.ProfileClass.LinkClass;
                }
            }
            catch
            {
                isvalid = false;
            }

            // The message is null exactly when the profile is accepted.
            errormessage = isvalid 
                ? null : LandeZa.OpticsPro.Export.Print.Properties.Resources.InvalidIccProfile;
            return isvalid;
        }

        #endregion
    }
}
