/*
 * Holds one internal on/off flag, switched on by default.
 */
using System.Windows.Forms;

namespace CALNONO {
    internal class Log_Ascom {
        internal bool Enabled = true;

        public Log_Ascom() {
        }
    }
}
