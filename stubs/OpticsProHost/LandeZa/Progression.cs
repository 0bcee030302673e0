// Stand-in for the host's LandeZa.OpticsPro progression: the progress contract shown by the
// host's progress window and its base implementation (value between Minimum and Maximum, a
// status, an error that ends it).
using System;

using LandeZa.OpticsPro.Interfaces.Progression;

namespace LandeZa.OpticsPro.Interfaces.Progression
{
    public enum ProgressionStatus
    {
        Active,
        Progressing,
        Cancelling,
        Completed,
        Error
    }

    public interface IProgression
    {
    }
}

namespace LandeZa.OpticsPro.DopCommon.Progression
{
    public class Progression : IProgression
    {
        public Progression(double minimum, double maximum, bool isCancellable)
        {
        }

        public event Action<IProgression, ProgressionStatus> ProgressionStatusChanged
        {
            add { }
            remove { }
        }

        public double Maximum { get; private set; }

        public virtual ProgressionStatus Status { get; set; }

        public double Current { get; set; }

        public Exception Error { get; set; }
    }
}
