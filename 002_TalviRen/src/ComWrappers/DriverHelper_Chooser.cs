namespace TalviRen.ComWrappers.ASCOM {
    public interface IDriverHelper_Chooser {
        string DeviceType { get; set; }
        string Choose(string currentProgId);
    }

    /// <summary>The driver chooser: lets the user pick one installed driver of DeviceType.</summary>
    public class DriverHelper_Chooser : LateBound, IDriverHelper_Chooser {
        public const string ProgId = "DriverHelper.Chooser";

        private DriverHelper_Chooser() : base(ProgId) {
        }

        public static IDriverHelper_Chooser Create() {
            return new DriverHelper_Chooser();
        }

        public string DeviceType {
            get { return Get<string>("DeviceType"); }
            set { Set("DeviceType", value); }
        }

        /// <summary>Returns the chosen driver's ProgId, or "" when the user cancels.</summary>
        public string Choose(string currentProgId) {
            return Call<string>("Choose", currentProgId);
        }
    }
}
