// Stand-in: a simulated alt-az telescope mount, shared by the mount-program stand-in (Pwi4Server)
// and the telescope-driver stand-ins (AscomTelescope). It tracks one target given by hour angle
// and declination at a fixed latitude; a goto slews to a new target in a fixed time, moving
// straight in altitude and azimuth. Azimuth runs from north through east; hour angle and the
// parallactic (field) angle are positive west of the meridian. Time is the machine's clock.
using System;
using System.Diagnostics;
using System.Globalization;
using System.Text;

namespace MountStandIn
{
    public class MountSim
    {
        const double SiderealDegsPerSec = 360.0 / 86164.0905;
        const double D2R = Math.PI / 180.0;

        public readonly double LatitudeDegs;
        public readonly double SlewSeconds;
        readonly Stopwatch clock = Stopwatch.StartNew();
        readonly object locker = new object();

        double targetHaAtSetDegs, targetDecDegs, targetSetSec;
        double slewStartSec = double.NegativeInfinity, slewFromAlt, slewFromAz;

        public MountSim(double latitudeDegs, double haDegs, double decDegs, double slewSeconds)
        {
            LatitudeDegs = latitudeDegs;
            SlewSeconds = slewSeconds;
            targetHaAtSetDegs = haDegs;
            targetDecDegs = decDegs;
        }

        /// <summary>Latitude from MOUNT_STANDIN_LATITUDE (degrees), else 33.</summary>
        public static MountSim FromEnvironment()
        {
            string lat = Environment.GetEnvironmentVariable("MOUNT_STANDIN_LATITUDE");
            return new MountSim(lat == null ? 33.0 : double.Parse(lat, CultureInfo.InvariantCulture), -10.0, 20.0, 5.0);
        }

        double Now { get { return clock.Elapsed.TotalSeconds; } }

        public void Goto(double haDegs, double decDegs)
        {
            lock (locker)
            {
                double t = Now;
                var from = Position(t);
                slewFromAlt = from[0];
                slewFromAz = from[1];
                slewStartSec = t;
                targetHaAtSetDegs = haDegs;
                targetDecDegs = decDegs;
                targetSetSec = t;
            }
        }

        public bool IsSlewing { get { lock (locker) return Now - slewStartSec < SlewSeconds; } }
        public double AltitudeDegs { get { lock (locker) return Position(Now)[0]; } }
        public double AzimuthDegs { get { lock (locker) return Position(Now)[1]; } }

        double TargetHa(double t) { return targetHaAtSetDegs + SiderealDegsPerSec * (t - targetSetSec); }

        /// <summary>Altitude and azimuth of the telescope at time t.</summary>
        double[] Position(double t)
        {
            double[] target = HaDecToAltAz(TargetHa(t), targetDecDegs);
            double f = (t - slewStartSec) / SlewSeconds;
            if (f >= 1) return target;
            double dAz = Wrap180(target[1] - slewFromAz);
            return new[] { slewFromAlt + f * (target[0] - slewFromAlt), Wrap360(slewFromAz + f * dAz) };
        }

        double[] HaDecToAltAz(double haDegs, double decDegs)
        {
            double h = haDegs * D2R, d = decDegs * D2R, p = LatitudeDegs * D2R;
            double alt = Math.Asin(Math.Sin(d) * Math.Sin(p) + Math.Cos(d) * Math.Cos(p) * Math.Cos(h));
            double az = Math.Atan2(-Math.Sin(h) * Math.Cos(d), Math.Sin(d) * Math.Cos(p) - Math.Cos(d) * Math.Cos(h) * Math.Sin(p));
            return new[] { alt / D2R, Wrap360(az / D2R) };
        }

        /// <summary>Parallactic angle from hour angle and declination: tan q = sin H / (tan lat cos dec - sin dec cos H).</summary>
        double FieldAngleOfHaDec(double haDegs, double decDegs)
        {
            double h = haDegs * D2R, d = decDegs * D2R, p = LatitudeDegs * D2R;
            return Math.Atan2(Math.Sin(h), Math.Tan(p) * Math.Cos(d) - Math.Sin(d) * Math.Cos(h)) / D2R;
        }

        /// <summary>Parallactic angle from altitude and azimuth, for the telescope while it slews.</summary>
        double FieldAngleOfAltAz(double altDegs, double azDegs)
        {
            double a = altDegs * D2R, z = azDegs * D2R, p = LatitudeDegs * D2R;
            return Math.Atan2(-Math.Sin(z) * Math.Cos(p), Math.Cos(a) * Math.Sin(p) - Math.Sin(a) * Math.Cos(p) * Math.Cos(z)) / D2R;
        }

        static double Wrap360(double x) { x %= 360; return x < 0 ? x + 360 : x; }
        static double Wrap180(double x) { x = Wrap360(x); return x >= 180 ? x - 360 : x; }

        /// <summary>The mount program's status, one key=value per line.</summary>
        public string StatusText(string extraLines)
        {
            lock (locker)
            {
                double t = Now;
                double[] here = Position(t);
                double atTarget = FieldAngleOfHaDec(TargetHa(t), targetDecDegs);
                // Rate over one second centred on now, wrapped so a pass through +-180 stays small.
                double rate = Wrap180(FieldAngleOfHaDec(TargetHa(t + 0.5), targetDecDegs) - FieldAngleOfHaDec(TargetHa(t - 0.5), targetDecDegs));
                var sb = new StringBuilder();
                Action<string, object> add = (k, v) => sb.Append(k).Append('=').Append(Convert.ToString(v, CultureInfo.InvariantCulture)).Append('\n');
                add("pwi4.version", "4.0.5-standin");
                add("site.latitude_degs", LatitudeDegs);
                add("mount.is_tracking", "true");
                add("mount.is_slewing", (t - slewStartSec < SlewSeconds) ? "true" : "false");
                add("mount.altitude_degs", here[0].ToString("R", CultureInfo.InvariantCulture));
                add("mount.azimuth_degs", here[1].ToString("R", CultureInfo.InvariantCulture));
                add("mount.target_dec_apparent_degs", targetDecDegs);
                add("mount.field_angle_here_degs", FieldAngleOfAltAz(here[0], here[1]).ToString("R", CultureInfo.InvariantCulture));
                add("mount.field_angle_at_target_degs", atTarget.ToString("R", CultureInfo.InvariantCulture));
                add("mount.field_angle_rate_at_target_degs_per_sec", rate.ToString("R", CultureInfo.InvariantCulture));
                // Also under the names the telescope driver's CommandString is asked for.
                add("mount.field_angle_degs", atTarget.ToString("R", CultureInfo.InvariantCulture));
                add("mount.field_angle_rate_degs_per_sec", rate.ToString("R", CultureInfo.InvariantCulture));
                return sb.ToString() + extraLines;
            }
        }
    }
}
