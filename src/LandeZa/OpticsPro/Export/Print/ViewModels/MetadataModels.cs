namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    using System.ComponentModel;
    using DxONET.LocalizationHelpers;

    // Labelled copy of the model caption position; the members share order and hence numeric values,
    // so LeftOfImage is 2 in both and casts between them match.
    /// <summary>
    /// The position of the metadata under or over the image.
    /// </summary>
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum MetadataPosition
    {
        /// <summary>
        /// Metadata is under the image.
        /// </summary>
        [LocalizableEnum("Below image")]
        BelowImage = 0,

        /// <summary>
        /// Metadata is above the image.
        /// </summary>
        [LocalizableEnum("Above image")]
        AboveImage,

        /// <summary>
        /// Metadata is at the left of image.
        /// </summary>
        [LocalizableEnum("Left of image")]
        LeftOfImage,

        /// <summary>
        /// Metadata is at the right of image.
        /// </summary>
        [LocalizableEnum("Right of image")]
        RightOfImage
    }

    // Labelled copy of the model caption type with the same member order and values; Exif is shown to
    // users as image name and metadata.
    /// <summary>
    /// The metadata type used for the caption.
    /// </summary>
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum MetadataType
    {
        /// <summary>
        /// The metadata caption is disabled.
        /// </summary>
        [LocalizableEnum("None")]
        None = 0,

        /// <summary>
        /// The metadata caption is the image name.
        /// </summary>
        [LocalizableEnum("Image name")]
        ImageName,

        /// <summary>
        /// The metadata caption is the image name and date taken.
        /// </summary>
        [LocalizableEnum("Image name and date")]
        ImageNameAndDate,

        /// <summary>
        /// The metadata caption is the image name and some exif data.
        /// </summary>
        [LocalizableEnum("Image name and metadata")]
        Exif
    }
}
