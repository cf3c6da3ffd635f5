namespace TalviRen.ComWrappers.ASCOM {
    public interface IAscomTelescope {
        bool Connected { get; set; }
        bool Slewing { get; }
        bool Tracking { get; }
        double Altitude { get; }
        double Azimuth { get; }
        double SiteLatitude { get; }
        string CommandString(string command);
    }

    /// <summary>A telescope driver found by its ProgId.</summary>
    public class AscomTelescope : LateBound, IAscomTelescope {
        private AscomTelescope(string progId) : base(progId) {
        }

        public static IAscomTelescope Create(string progId) {
            return new AscomTelescope(progId);
        }

        public bool Connected {
            get { return Get<bool>("Connected"); }
            set { Set("Connected", value); }
        }

        public bool Slewing { get { return Get<bool>("Slewing"); } }
        public bool Tracking { get { return Get<bool>("Tracking"); } }
        public double Altitude { get { return Get<double>("Altitude"); } }
        public double Azimuth { get { return Get<double>("Azimuth"); } }
        public double SiteLatitude { get { return Get<double>("SiteLatitude"); } }

        /// <summary>Sends a driver-specific command; the command is passed on as written (raw).</summary>
        public string CommandString(string command) {
            return Call<string>("CommandString", command, true);
        }
    }
}
