/*
 * Lets every settings object load and persist its own values.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public interface ISettingsBase
    {
        void LoadSettings();

        void SaveSettings();
    }
}
