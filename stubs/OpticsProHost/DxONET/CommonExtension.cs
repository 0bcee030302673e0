// Stand-in for the host's DxONET.Common.Extension namespace: the plug-in imports it but calls
// none of its members, so one empty placeholder type lets the using lines compile.
namespace DxONET.Common.Extension
{
    internal static class Placeholder
    {
    }
}
