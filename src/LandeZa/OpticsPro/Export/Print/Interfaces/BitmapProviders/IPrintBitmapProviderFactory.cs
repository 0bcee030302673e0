/*
 * Creates the bitmap provider that renders a given print item.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders
{
    using LandeZa.OpticsPro.Models;

    /// <summary>
    /// Interface to implement to provides instances of <see cref="IPrintBitmapProvider"/>
    /// which is the interface holding all necessary information of an image used for printing.
    /// </summary>
    public interface IPrintBitmapProviderFactory
    {
        /// <summary>
        /// Create an instance of <see cref="IPrintBitmapProvider"/>.
        /// </summary>
        /// <param name="printItem">The print item to use during creation.</param>
        /// <returns>
        /// An instance of <see cref="IPrintBitmapProvider"/>.
        /// </returns>
        IPrintBitmapProvider CreateBitmapProvider(IPrintItem printItem);
    }
}
