// Stand-in for the host's DxONET.SingletonProviderBase<T>: gives a class one shared instance
// through the static Instance property.
namespace DxONET
{
    public abstract class SingletonProviderBase<T> where T : class, new()
    {
        public static T Instance { get; private set; }
    }
}
