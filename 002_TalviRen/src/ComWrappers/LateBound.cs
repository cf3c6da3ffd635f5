using System;
using System.Reflection;
using System.Runtime.ExceptionServices;
using Microsoft.VisualBasic;

namespace TalviRen.ComWrappers.ASCOM {
    /// <summary>
    /// Holds a driver object made by ProgId and reaches its members by name at run time, so no
    /// driver assembly is referenced at build time. A driver's own exception is passed on as it
    /// is, not wrapped, so its message reaches the user.
    /// </summary>
    public abstract class LateBound {
        protected readonly object Target;

        protected LateBound(string progId) {
            Target = Interaction.CreateObject(progId);
        }

        protected T Get<T>(string name) {
            return (T)Invoke(name, CallType.Get);
        }

        protected void Set(string name, object value) {
            Invoke(name, CallType.Let, value);
        }

        protected T Call<T>(string name, params object[] args) {
            return (T)Invoke(name, CallType.Method, args);
        }

        private object Invoke(string name, CallType type, params object[] args) {
            try {
                return Interaction.CallByName(Target, name, type, args);
            }
            catch (TargetInvocationException ex) when (ex.InnerException != null) {
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
                throw;
            }
        }
    }
}
