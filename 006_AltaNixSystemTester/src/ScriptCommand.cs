/*
 * Script commands, each built from one script line, which keeps its line number and text. Each
 * command takes the tester in Begin, using its logging and its controller. The three concrete
 * commands here make a directory, send a raw command to the controller, or log the heatsink
 * temperature. All three do their work in Begin and return false from Step.
 */
namespace AltaNix.SystemTester {
    internal abstract class ScriptCommand {

        public abstract void Begin(SystemTester testEnvironment);
        public abstract bool Step(SystemTester testEnvironment);
        public string ScriptLineText { get; }

        public int ScriptLineNumber { get; }

        public ScriptCommand(int scriptLineNumber, string scriptLineText) {
            ScriptLineNumber = scriptLineNumber;
            ScriptLineText = scriptLineText;
        }
    }

    /// <summary>
    /// Makes any needed directories
    /// </summary>
    internal class MkdirScriptCommand : ScriptCommand {
        public MkdirScriptCommand(int scriptLineNumber, string scriptLineText, string dirName) : base(scriptLineNumber, scriptLineText) {
            DirName = dirName;
        }

        public string DirName { get; private set; }

        public override void Begin(SystemTester env) {
            env.LogInfo("Create directory '" + DirName + "'");
            // Checking first lets the log note a directory that is already there; CreateDirectory
            // also creates any missing parent directories in the path.
            if (System.IO.Directory.Exists(DirName)) {
                env.LogInfo("(Directory already exists)"); //Do nothing if directory already exists
            }
            else {
                System.IO.Directory.CreateDirectory(DirName);
            }
        }

        /// <summary>
        /// All work is done in Begin, so Step just returns false.
        /// </summary>
        public override bool Step(SystemTester env) {
            return false;
        }

    }

    /// <summary>
    /// Raw command sent to the controller
    /// </summary>
    internal class RawScriptCommand : ScriptCommand {
        public RawScriptCommand(int scriptLineNumber, string scriptLineText, string rawCommand) : base(scriptLineNumber, scriptLineText) {
            RawCommand = rawCommand;
        }

        public string RawCommand { get; private set; }

        public override void Begin(SystemTester env) {
            env.LogInfo("Send raw command: '" + RawCommand + "'");
            // The text is passed on unchanged, exactly as the script gave it.
            env.Controller.SendCommand(RawCommand);
        }

        public override bool Step(SystemTester env) {
            return false;
        }
    }


    //LogTemp
    internal class LogTempScriptCommand : ScriptCommand {
        public LogTempScriptCommand(int scriptLineNumber, string scriptLineText) : base(scriptLineNumber, scriptLineText) {
        }

        public override void Begin(SystemTester env) {
            // Reads HeatsinkTempF once and logs it, for example "Temp F = 85".
            env.LogInfo(string.Format("Temp F = {0}", env.Controller.HeatsinkTempF));
        }

        public override bool Step(SystemTester env) {
            return false;
        }
    }
}
