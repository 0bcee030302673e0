/*
 * Classifies why printing stopped; Undefined is the default zero value.
 */
namespace LandeZa.OpticsPro.Export.Print.Processing
{
    internal enum ErrorType
    {
        Undefined,
        PrintingError,
        ProcessingError,
        PrintingCancelled
    }
}
