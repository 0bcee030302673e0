// Stand-in for the host application's own implementations of the contracts the plug-in imports
// (LandeZa.OpticsPro.Models). The plug-in names only the namespace, in a using line, so one empty
// placeholder type lets it compile.
namespace LandeZa.OpticsPro.Models
{
    internal static class Placeholder
    {
    }
}
