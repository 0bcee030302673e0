/*
 * Classifies why printing stopped; Undefined is the default zero value.
 */
namespace LandeZa.OpticsPro.Export.Print.Processing
{
    /// <summary>
    /// Enumeration containing all possible error type of the print processing.
    /// </summary>
    internal enum ErrorType
    {
        /// <summary>
        /// Undefined error, should not answer this value.
        /// </summary>
        Undefined,

        /// <summary>
        /// Problem with the generation of the print image.
        /// </summary>
        PrintingError,

        /// <summary>
        /// Problem with the generation of the thumbnail.
        /// </summary>
        ProcessingError,

        /// <summary>
        /// Printing cancelled by the user.
        /// </summary>
        PrintingCancelled
    }
}
