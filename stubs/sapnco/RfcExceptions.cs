// Stand-in for the RFC connector (SAP.Middleware.Connector): its exceptions. Logon, communication and
// ABAP errors are siblings, as the callers' catch order needs.
using System;

namespace SAP.Middleware.Connector
{
    public class RfcBaseException : Exception
    {
        public RfcBaseException(string message) : base(message) { }
    }

    public class RfcCommunicationException : RfcBaseException
    {
        public RfcCommunicationException(string message) : base(message) { }
    }

    public class RfcLogonException : RfcBaseException
    {
        public RfcLogonException(string message) : base(message) { }
    }

    public class RfcInvalidParameterException : RfcBaseException
    {
        public RfcInvalidParameterException(string message) : base(message) { }
    }

    public class RfcAbapBaseException : RfcBaseException
    {
        public RfcAbapBaseException(string message) : base(message) { }
    }

    // An exception that a function module raises by name (Key).
    public class RfcAbapException : RfcAbapBaseException
    {
        public string Key { get; private set; }

        public RfcAbapException(string key, string message) : base(message) { Key = key; }
    }
}
