using Microsoft.VisualBasic;

namespace TalviRen.ComWrappers.ASCOM {
    /// <summary>
    /// Holds a driver object made by ProgId and reaches its members by name at run time, so no
    /// driver assembly is referenced at build time.
    /// </summary>
    public abstract class LateBound {
        protected readonly object Target;

        protected LateBound(string progId) {
            Target = Interaction.CreateObject(progId);
        }

        protected T Get<T>(string name) {
            return (T)Interaction.CallByName(Target, name, CallType.Get);
        }

        protected void Set(string name, object value) {
            Interaction.CallByName(Target, name, CallType.Let, value);
        }

        protected T Call<T>(string name, params object[] args) {
            return (T)Interaction.CallByName(Target, name, CallType.Method, args);
        }
    }
}
