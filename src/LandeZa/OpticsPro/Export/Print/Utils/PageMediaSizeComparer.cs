/*
 * Equality comparer that treats two page media sizes as equal when their name, width and height
 * all match, whatever the instances. Equals throws on a null argument. GetHashCode XORs the hash
 * codes of the same three fields, so equal sizes always hash alike.
 */
namespace LandeZa.OpticsPro.Export.Print.Utils
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Printing;

    using DxONET;

    #endregion // Using Directives

    public class PageMediaSizeComparer : SingletonProviderBase<PageMediaSizeComparer>, IEqualityComparer<PageMediaSize>
    {
        #region Methods

        public bool Equals(PageMediaSize x, PageMediaSize y)
        {
            if (x == null)
            {
                throw new ArgumentNullException("x");
            }

            if (y == null)
            {
                throw new ArgumentNullException("y");
            }

            return x.PageMediaSizeName == y.PageMediaSizeName && x.Width == y.Width && x.Height == y.Height;
        }

        public int GetHashCode(PageMediaSize obj)
        {
            return obj.Width.GetHashCode() ^ obj.Height.GetHashCode() ^ obj.PageMediaSizeName.GetHashCode();
        }

        #endregion // Methods
    }
}
