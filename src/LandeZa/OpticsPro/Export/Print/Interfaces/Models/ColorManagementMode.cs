/*
 * Says whether the printer or a custom ICC profile handles colour.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    /// <summary>
    /// The color management mode.
    /// </summary>
    public enum ColorManagementMode
    {
        /// <summary>
        /// Color management is done by the printer.
        /// </summary>
        ManagedByPrinter = 0,

        /// <summary>
        /// Color management is done by the software and a custom ICC must be provided.
        /// </summary>
        CustomIccProfile
    }
}
