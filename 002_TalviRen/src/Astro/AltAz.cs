using System;
using TalviRen.Maths;

namespace TalviRen.Astro {
    /// <summary>Altitude above the horizon and azimuth from north through east.</summary>
    public class AltAz {
        private readonly Angle _alt;
        private readonly Angle _az;

        public AltAz(Angle alt, Angle az) {
            _alt = alt;
            _az = az;
        }

        /// <summary>Hour angle (positive west of the meridian) and declination at the given latitude.</summary>
        public HaDec ToHaDec(Angle latitude) {
            double alt = _alt.Rads, az = _az.Rads, lat = latitude.Rads;
            double sinDec = Math.Sin(alt) * Math.Sin(lat) + Math.Cos(alt) * Math.Cos(lat) * Math.Cos(az);
            double dec = Math.Asin(Math.Max(-1.0, Math.Min(1.0, sinDec)));
            double ha = Math.Atan2(-Math.Sin(az) * Math.Cos(alt),
                                   Math.Sin(alt) * Math.Cos(lat) - Math.Cos(alt) * Math.Cos(az) * Math.Sin(lat));
            return new HaDec(Angle.FromRads(ha), Angle.FromRads(dec));
        }
    }
}
