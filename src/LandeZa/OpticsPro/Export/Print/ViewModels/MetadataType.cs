/*
 * Labelled copy of the model caption type with the same member order and values; Exif is shown to
 * users as image name and metadata.
 */
using System.ComponentModel;
using DxONET.LocalizationHelpers;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum MetadataType
    {
        [LocalizableEnum("None")]
        None,
        [LocalizableEnum("Image name")]
        ImageName,
        [LocalizableEnum("Image name and date")]
        ImageNameAndDate,
        [LocalizableEnum("Image name and metadata")]
        Exif
    }
}
