/*
 * Places the caption on one side of its printed image.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public enum MetadataPosition
    {
        BelowImage,
        AboveImage,
        LeftOfImage,
        RightOfImage
    }
}
