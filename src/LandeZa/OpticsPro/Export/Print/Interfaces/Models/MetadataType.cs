/*
 * Chooses what caption text, if any, prints with each image.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public enum MetadataType
    {
        None,
        ImageName,
        ImageNameAndDate,
        Exif
    }
}
