// Stand-in for the host's LandeZa.OpticsPro progression: the progress contract shown by the
// host's progress window and its base implementation (value between Minimum and Maximum, a
// status with a change event, an error that ends it).
using System;

using LandeZa.OpticsPro.Interfaces.Progression;

namespace LandeZa.OpticsPro.Interfaces.Progression
{
    public enum ProgressionStatus
    {
        Inactive,
        Active,
        Progressing,
        Cancelling,
        Completed,
        Error
    }

    public interface IProgression
    {
        event Action<IProgression, ProgressionStatus> ProgressionStatusChanged;

        event Action<IProgression> ProgressionChanged;

        ProgressionStatus Status { get; }

        double Minimum { get; }

        double Maximum { get; }

        double Current { get; }

        bool IsCancellable { get; }

        Exception Error { get; }
    }
}

namespace LandeZa.OpticsPro.DopCommon.Progression
{
    public class Progression : IProgression
    {
        private readonly object sync = new object();
        private ProgressionStatus status = ProgressionStatus.Inactive;
        private double current;
        private Exception error;

        public Progression(double minimum, double maximum, bool isCancellable)
        {
            if (maximum < minimum)
            {
                throw new ArgumentOutOfRangeException("maximum");
            }

            Minimum = minimum;
            Maximum = maximum;
            current = minimum;
            IsCancellable = isCancellable;
        }

        public event Action<IProgression, ProgressionStatus> ProgressionStatusChanged;

        public event Action<IProgression> ProgressionChanged;

        public double Minimum { get; private set; }

        public double Maximum { get; private set; }

        public bool IsCancellable { get; private set; }

        public virtual ProgressionStatus Status
        {
            get { return status; }
            set
            {
                lock (sync)
                {
                    if (status == value)
                    {
                        return;
                    }

                    status = value;
                }

                var handler = ProgressionStatusChanged;
                if (handler != null)
                {
                    handler(this, value);
                }
            }
        }

        /// <summary>
        /// The progress value, kept between Minimum and Maximum.
        /// </summary>
        public double Current
        {
            get { return current; }
            set
            {
                lock (sync)
                {
                    current = Math.Max(Minimum, Math.Min(Maximum, value));
                }

                var handler = ProgressionChanged;
                if (handler != null)
                {
                    handler(this);
                }
            }
        }

        /// <summary>
        /// Setting an error ends the progression with the Error status.
        /// </summary>
        public Exception Error
        {
            get { return error; }
            set
            {
                error = value;
                if (value != null)
                {
                    Status = ProgressionStatus.Error;
                }
            }
        }
    }
}
