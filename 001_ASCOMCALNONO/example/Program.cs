// Example of an ASCOM client of the CALNONO focuser driver: creates the driver by its ID, connects
// (the driver connects to CALNONO's server, which must be running, and the focuser), moves the
// focuser by the given steps (default 100), reads back position and temperature, starts a move to 0 and
// halts it, and disconnects.
//   mono FocuserExample.exe [steps]
using System;
using System.Threading;
using ASCOM.DeviceInterface;
using Microsoft.VisualBasic;

class Program
{
    static int Main(string[] args)
    {
        int steps = args.Length > 0 ? int.Parse(args[0]) : 100;
        var focuser = (IFocuserV2)Interaction.CreateObject("ASCOM.CALNONO.Focuser");
        Console.WriteLine("{0} {1}", focuser.Description, focuser.DriverVersion);
        focuser.Connected = true;
        Console.WriteLine("Connected: MaxStep {0}, MaxIncrement {1}, position {2}",
            focuser.MaxStep, focuser.MaxIncrement, focuser.Position);

        int target = Math.Min(focuser.Position + steps, focuser.MaxStep);
        focuser.Move(target);
        WaitWhileMoving(focuser);
        Console.WriteLine("Moved to {0}: position {1}, temperature {2}", target, focuser.Position, focuser.Temperature);

        focuser.Move(0);
        Thread.Sleep(500);
        focuser.Halt();
        WaitWhileMoving(focuser);
        Console.WriteLine("Halted on the way to 0: position {0}", focuser.Position);

        focuser.Connected = false;
        Console.WriteLine("Disconnected: {0}", !focuser.Connected);
        focuser.Dispose();
        return 0;
    }

    static void WaitWhileMoving(IFocuserV2 focuser)
    {
        while (focuser.IsMoving)
            Thread.Sleep(250);
    }
}
