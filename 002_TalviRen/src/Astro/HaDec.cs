using System;
using TalviRen.Maths;

namespace TalviRen.Astro {
    /// <summary>Hour angle (positive west of the meridian) and declination.</summary>
    public class HaDec {
        private readonly Angle _ha;
        private readonly Angle _dec;

        public HaDec(Angle ha, Angle dec) {
            _ha = ha;
            _dec = dec;
        }

        /// <summary>
        /// The angle at the object between the directions to the celestial pole and to the zenith,
        /// positive west of the meridian: zero on the meridian south of the zenith.
        /// </summary>
        public Angle ParallacticAngle(Angle latitude) {
            double ha = _ha.Rads, dec = _dec.Rads, lat = latitude.Rads;
            return Angle.FromRads(Math.Atan2(Math.Sin(ha) * Math.Cos(lat),
                                             Math.Sin(lat) * Math.Cos(dec) - Math.Cos(lat) * Math.Sin(dec) * Math.Cos(ha)));
        }
    }
}
