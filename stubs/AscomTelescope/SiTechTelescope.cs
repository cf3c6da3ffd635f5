// Stand-in for a telescope driver that drives its own mount (ProgId SiTech.Telescope, the default
// custom derotation driver). All instances in a process share one simulated alt-az mount
// (MountSim, latitude from MOUNT_STANDIN_LATITUDE), tracking a target from start-up.
using System;
using System.Runtime.InteropServices;

namespace MountStandIn
{
    [ProgId("SiTech.Telescope")]
    public class SiTechTelescope
    {
        static readonly MountSim mount = MountSim.FromEnvironment();
        bool connected;

        public bool Connected { get { return connected; } set { connected = value; } }
        public bool Slewing { get { return ConnectedMount().IsSlewing; } }
        public bool Tracking { get { ConnectedMount(); return true; } }
        public double Altitude { get { return ConnectedMount().AltitudeDegs; } }
        public double Azimuth { get { return ConnectedMount().AzimuthDegs; } }
        public double SiteLatitude { get { return ConnectedMount().LatitudeDegs; } }

        MountSim ConnectedMount()
        {
            if (!connected) throw new InvalidOperationException("Not connected");
            return mount;
        }
    }
}
