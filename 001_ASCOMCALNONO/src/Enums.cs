namespace ASCOM.CALNONO
{
    /// <summary>How much the driver logs, from most to least: Logger writes a message whose level is at or above its own.</summary>
    enum LoggerLevel { Trace, Debug, Info, Warning, Error }

    /// <summary>Where the UpdaterThread stands with CALNONO.</summary>
    enum UpdaterThreadState { Disconnected, ConnectingToPwi, Updating, LostConnection }
}
