/*
 * Names the two grid axes: row and column.
 */
namespace LandeZa.OpticsPro.Export.Print.Converters
{
    public enum GridPosition
    {
        Row,
        Column
    }
}
