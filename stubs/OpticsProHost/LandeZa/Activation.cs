// Stand-in for the host's LandeZa.OpticsPro.Activation: the trial/licence feature check. This
// stand-in always reports the trial as expired (with a valid clock), so the plug-in's trial
// check stays in force; it grants nothing.
using System.ComponentModel.Composition;

namespace LandeZa.OpticsPro.Activation.Interfaces
{
    public interface IOpticsProFeature
    {
        bool IsExpired { get; }

        bool IsClockValid { get; }
    }
}

namespace LandeZa.OpticsPro.Activation
{
    [Export(typeof(LandeZa.OpticsPro.Activation.Interfaces.IOpticsProFeature))]
    [PartCreationPolicy(CreationPolicy.Shared)]
    public sealed class ExpiredTrialFeature : LandeZa.OpticsPro.Activation.Interfaces.IOpticsProFeature
    {
        public bool IsExpired
        {
            get { return true; }
        }

        public bool IsClockValid
        {
            get { return true; }
        }
    }
}
