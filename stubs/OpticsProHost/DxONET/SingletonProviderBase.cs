// Stand-in for the host's DxONET.SingletonProviderBase<T>: gives a class one shared, lazily
// created instance through the static Instance property.
using System;

namespace DxONET
{
    public abstract class SingletonProviderBase<T> where T : class, new()
    {
        private static readonly Lazy<T> instance = new Lazy<T>(() => new T(), true);

        public static T Instance
        {
            get { return instance.Value; }
        }
    }
}
