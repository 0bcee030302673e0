/*
 * Labelled copy of the model caption position; the members share order and hence numeric values,
 * so LeftOfImage is 2 in both and casts between them match.
 */
using System.ComponentModel;
using DxONET.LocalizationHelpers;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum MetadataPosition
    {
        [LocalizableEnum("Below image")]
        BelowImage,
        [LocalizableEnum("Above image")]
        AboveImage,
        [LocalizableEnum("Left of image")]
        LeftOfImage,
        [LocalizableEnum("Right of image")]
        RightOfImage
    }
}
