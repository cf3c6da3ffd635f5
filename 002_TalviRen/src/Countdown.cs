using System;
using System.Diagnostics;

namespace TalviRen {
    /// <summary>A fixed span of time that starts when the countdown is made.</summary>
    public class Countdown {
        private readonly Stopwatch _elapsed = Stopwatch.StartNew();
        private readonly TimeSpan _length;

        private Countdown(TimeSpan length) {
            _length = length;
        }

        public static Countdown AlreadyExpired {
            get { return new Countdown(TimeSpan.Zero); }
        }

        public static Countdown Seconds(double seconds) {
            return new Countdown(TimeSpan.FromSeconds(seconds));
        }

        public bool Expired {
            get { return _elapsed.Elapsed >= _length; }
        }

        public TimeSpan TimeRemaining {
            get {
                TimeSpan left = _length - _elapsed.Elapsed;
                return left > TimeSpan.Zero ? left : TimeSpan.Zero;
            }
        }
    }

    public static class TimeSpanExtensions {
        /// <summary>Whole minutes and two-digit seconds, e.g. "123m22s".</summary>
        public static string ToStringMmSSs(this TimeSpan span) {
            return string.Format("{0}m{1:00}s", (long)span.TotalMinutes, span.Seconds);
        }
    }
}
