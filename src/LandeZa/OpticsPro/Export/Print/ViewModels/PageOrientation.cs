/*
 * Offers portrait or landscape, each with a display label.
 */
using DxONET.LocalizationHelpers;
using System;
using System.ComponentModel;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    /// <summary>
    /// Defines for a page size if it is portrait or landscape.
    /// Do not modify these values.
    /// </summary>
    [Serializable]
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    internal enum PageOrientation
    {
        /// <summary>
        /// The page size is portrait. 
        /// The numbers are explicit and stored when serialized; zero, the default, names neither
        /// member.
        /// </summary>
        [LocalizableEnum("Portrait")]
        Portrait = 2,

        /// <summary>
        /// The page size is landscape.
        /// </summary>
        [LocalizableEnum("Landscape")]
        Landscape = 1
    }
}
