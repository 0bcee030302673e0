/*
 * Lists the paper sizes offered to the user, each with a display label giving its dimensions.
 */
using System.ComponentModel;
using DxONET.LocalizationHelpers;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    internal enum PageMediaSizeName
    {
        [LocalizableEnum("Unknown")]
        Unknown = 0,
        [LocalizableEnum("Tabloid (11 x 17\")")]
        NorthAmericaTabloid = 110,
        [LocalizableEnum("Legal (8.5 x 14\")")]
        NorthAmericaLegal = 91,
        [LocalizableEnum("Letter (8.5 x 11\")")]
        NorthAmericaLetter = 93,
        [LocalizableEnum("Executive (7.25 x 10.5\")")]
        NorthAmericaExecutive = 88,
        [LocalizableEnum("Statement (5.5 x 8.5\")")]
        NorthAmericaStatement = 107,
        [LocalizableEnum("4 x 6\" (10 x 15 cm)")]
        NorthAmerica4x6 = 163,
        [LocalizableEnum("A3 (297 x 420 mm)")]
        ISOA3 = 5,
        [LocalizableEnum("A4 (210 x 297 mm)")]
        ISOA4 = 8,
        [LocalizableEnum("A5 (148 x 210 mm)")]
        ISOA5 = 11,
        [LocalizableEnum("A6 (105 x 148 mm)")]
        ISOA6 = 14
    }
}
