/*
 * Says whether the printer or a custom ICC profile handles colour.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public enum ColorManagementMode
    {
        ManagedByPrinter,
        CustomIccProfile
    }
}
