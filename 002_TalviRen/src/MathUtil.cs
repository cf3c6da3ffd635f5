namespace TalviRen {
    public static class MathUtil {
        /// <summary>Wraps value into [min, max).</summary>
        public static double Rerange(double value, double min, double max) {
            double range = max - min;
            double r = (value - min) % range;
            if (r < 0)
                r += range;
            double result = min + r;
            // A tiny negative remainder plus range can round up to max itself.
            return result >= max ? min : result;
        }

        /// <summary>Wraps an angle in degrees into [min, min + 360).</summary>
        public static double RerangeDegs(double value, double min) {
            return Rerange(value, min, min + 360.0);
        }
    }
}
