using System;

namespace CALNONO
{
    /// <summary>
    /// Angle constants used by the mount and display code.
    /// </summary>
    static class Constants
    {
        internal const double pi = Math.PI;
        internal const double twoPi = 2.0 * Math.PI;
        /// <summary>One arc second in radians.</summary>
        internal const double secondArcRad = Math.PI / (180.0 * 3600.0);
    }
}
