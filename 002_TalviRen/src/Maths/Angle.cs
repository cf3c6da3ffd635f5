using System;

namespace TalviRen.Maths {
    public struct Angle {
        private readonly double _rads;

        private Angle(double rads) {
            _rads = rads;
        }

        public static Angle Zero {
            get { return new Angle(0); }
        }

        public static Angle FromDegs(double degs) {
            return new Angle(degs * Math.PI / 180.0);
        }

        internal static Angle FromRads(double rads) {
            return new Angle(rads);
        }

        public double Degs {
            get { return _rads * 180.0 / Math.PI; }
        }

        public double Rads {
            get { return _rads; }
        }

        public static Angle operator +(Angle a, Angle b) {
            return new Angle(a._rads + b._rads);
        }

        /// <summary>The same direction, expressed in [minDegs, maxDegs).</summary>
        public Angle RerangeDegs(double minDegs, double maxDegs) {
            return FromDegs(MathUtil.Rerange(Degs, minDegs, maxDegs));
        }
    }
}
