using System;
using System.Collections.Generic;

namespace TalviRen.SDK {
    /// <summary>
    /// The mount-control program's status reply, one key=value per line. A missing or malformed
    /// value throws, so a bad reply is never taken for a real position.
    /// </summary>
    public class Pwi4Status {
        public MountStatus Mount { get; private set; }
        public SiteStatus Site { get; private set; }

        public Pwi4Status(string statusText) {
            var values = new Dictionary<string, string>();
            foreach (string rawLine in statusText.Split('\n')) {
                string line = rawLine.Trim();
                int eq = line.IndexOf('=');
                if (eq > 0)
                    values[line.Substring(0, eq)] = line.Substring(eq + 1);
            }
            Func<string, string> get = key => {
                string v;
                if (!values.TryGetValue(key, out v))
                    throw new FormatException("Mount status lacks " + key);
                return v;
            };
            Func<string, bool> getBool = key => bool.Parse(get(key));
            Func<string, double> getDouble = key => get(key).ParseDoubleStrict();

            Mount = new MountStatus {
                IsTracking = getBool("mount.is_tracking"),
                IsSlewing = getBool("mount.is_slewing"),
                FieldAngleHereDegs = getDouble("mount.field_angle_here_degs"),
                FieldAngleAtTargetDegs = getDouble("mount.field_angle_at_target_degs"),
                FieldAngleRateAtTargetDegsPerSec = getDouble("mount.field_angle_rate_at_target_degs_per_sec"),
                TargetDecApparentDegs = getDouble("mount.target_dec_apparent_degs"),
            };
            Site = new SiteStatus { LatitudeDegs = getDouble("site.latitude_degs") };
        }

        public class MountStatus {
            public bool IsTracking;
            public bool IsSlewing;
            public double FieldAngleHereDegs;
            public double FieldAngleAtTargetDegs;
            public double FieldAngleRateAtTargetDegsPerSec;
            public double TargetDecApparentDegs;
        }

        public class SiteStatus {
            public double LatitudeDegs;
        }
    }
}
