/*
 * Lets every settings object load and persist its own values.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    /// <summary>
    /// Interface defining a settings object.
    /// </summary>
    public interface ISettingsBase
    {
        /// <summary>
        /// Called to load the settings.
        /// </summary>
        void LoadSettings(); 

        /// <summary>
        /// Called to save the settings.
        /// </summary>
        void SaveSettings(); 
    }
}
