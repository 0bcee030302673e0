// Stand-in for the host's DxONET.Common.Extension namespace: the plug-in imports it but calls
// none of its members; this one helper only gives the namespace a type.
namespace DxONET.Common.Extension
{
    public static class StringExtension
    {
        /// <summary>
        /// True when the text is null, empty or white space.
        /// </summary>
        public static bool IsNullOrBlank(this string text)
        {
            return string.IsNullOrWhiteSpace(text);
        }
    }
}
