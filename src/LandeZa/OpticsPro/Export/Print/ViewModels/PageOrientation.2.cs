/*
 * Offers portrait or landscape, each with a display label.
 */
using System;
using System.ComponentModel;
using DxONET.LocalizationHelpers;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    [Serializable]
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    internal enum PageOrientation
    {
        /// <summary>
        /// The numbers are explicit and stored when serialized; zero, the default, names neither
        /// member.
        /// </summary>
        [LocalizableEnum("Portrait")]
        Portrait = 2,
        [LocalizableEnum("Landscape")]
        Landscape = 1
    }
}
