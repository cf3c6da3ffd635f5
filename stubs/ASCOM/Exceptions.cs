// Stand-in for the ASCOM platform's driver exceptions and error codes (the ASCOM platform is not
// to be had here): only what the focuser driver 001_ASCOMCALNONO throws.
using System;

namespace ASCOM
{
    public static class ErrorCodes
    {
        /// <summary>First of the error numbers that a driver may use for its own errors.</summary>
        public const int DriverBase = unchecked((int)0x80040500);
    }

    public class DriverException : Exception
    {
        public DriverException(string message) : this(message, ErrorCodes.DriverBase) { }

        /// <summary>number is the error code (HResult) that the client sees.</summary>
        public DriverException(string message, int number) : base(message)
        {
            HResult = number;
        }
    }

    public class NotConnectedException : DriverException
    {
        public NotConnectedException(string message) : base(message, unchecked((int)0x80040407)) { }
    }

    public class MethodNotImplementedException : DriverException
    {
        public MethodNotImplementedException(string method)
            : base(method + " is not implemented in this driver.", unchecked((int)0x80040400)) { }
    }
}
