namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    // Places the caption on one side of its printed image.
    /// <summary>
    /// The position of the metadata under or over the image.
    /// </summary>
    public enum MetadataPosition
    {
        /// <summary>
        /// Metadata is under the image.
        /// </summary>
        BelowImage = 0,

        /// <summary>
        /// Metadata is above the image.
        /// </summary>
        AboveImage,

        /// <summary>
        /// Metadata is at the left of image.
        /// </summary>
        LeftOfImage,

        /// <summary>
        /// Metadata is at the right of image.
        /// </summary>
        RightOfImage
    }

    // Chooses what caption text, if any, prints with each image.
    /// <summary>
    /// The metadata type used for the caption.
    /// </summary>
    public enum MetadataType
    {
        /// <summary>
        /// The metadata caption is disabled.
        /// </summary>
        None = 0,

        /// <summary>
        /// The metadata caption is the image name.
        /// </summary>
        ImageName,

        /// <summary>
        /// The metadata caption is the image name and date taken.
        /// </summary>
        ImageNameAndDate,

        /// <summary>
        /// The metadata caption is the image name and some exif data.
        /// </summary>
        Exif
    }

    // Callback for page size changes; its height parameter comes before width.
    /// <summary>
    /// Delegate specifying the page size has changed.
    /// </summary>
    /// <param name="orientationChanged">Inidcates that the orientation has changed.</param>
    /// <param name="height">The new heigth.</param>
    /// <param name="width">The new width.</param>
    public delegate void PageSizeChangedHandler(bool orientationChanged, double height, double width);
}
