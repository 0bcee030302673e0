/*
 * Lists the paper sizes offered to the user, each with a display label giving its dimensions.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    using System.ComponentModel;
    using DxONET.LocalizationHelpers;

    /// <summary>
    /// Define known paper sizes.
    /// </summary>
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    internal enum PageMediaSizeName
    {
        /// <summary>
        /// Unknown paper size
        /// </summary>
        [LocalizableEnum("Unknown")]
        Unknown = 0,

        /// <summary>
        /// North American Tabloid size
        /// </summary>
        [LocalizableEnum("Tabloid (11 x 17\")")]
        NorthAmericaTabloid = 110,

        /// <summary>
        /// North American Legal size
        /// </summary>
        [LocalizableEnum("Legal (8.5 x 14\")")]
        NorthAmericaLegal = 91,

        /// <summary>
        /// North American Letter size
        /// </summary>
        [LocalizableEnum("Letter (8.5 x 11\")")]
        NorthAmericaLetter = 93,

        /// <summary>
        /// North American Executive size
        /// </summary>
        [LocalizableEnum("Executive (7.25 x 10.5\")")]
        NorthAmericaExecutive = 88,

        /// <summary>
        /// North American Note size
        /// </summary>
        [LocalizableEnum("Statement (5.5 x 8.5\")")]
        NorthAmericaStatement = 107,

        /// <summary>
        /// 4 by 6 inch low cost photo
        /// </summary>
        [LocalizableEnum("4 x 6\" (10 x 15 cm)")]
        NorthAmerica4x6 = 163,

        /// <summary>
        /// A3 size
        /// </summary>
        [LocalizableEnum("A3 (297 x 420 mm)")]
        ISOA3 = 5,

        /// <summary>
        /// A4 size
        /// </summary>
        [LocalizableEnum("A4 (210 x 297 mm)")]
        ISOA4 = 8,

        /// <summary>
        /// A5 size
        /// </summary>
        [LocalizableEnum("A5 (148 x 210 mm)")]
        ISOA5 = 11,

        /// <summary>
        /// A6 size
        /// </summary>
        [LocalizableEnum("A6 (105 x 148 mm)")]
        ISOA6 = 14
    }
}
