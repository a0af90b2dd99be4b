// Stand-in for the RFC connector (SAP.Middleware.Connector): destinations, repository and system
// attributes. A destination whose host is this machine talks to the backend stand-in (assembly bwserver,
// loaded by name) in the same process; any other host is unreachable.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.ExceptionServices;

namespace SAP.Middleware.Connector
{
    public static class RfcDestinationManager
    {
        public static RfcDestination GetDestination(RfcConfigParameters parameters)
        {
            return new RfcDestination(parameters);
        }
    }

    public class RfcDestination
    {
        private readonly Dictionary<string, string> parameters;
        private IDictionary<string, string> logon;

        internal RfcDestination(RfcConfigParameters parameters)
        {
            this.parameters = new Dictionary<string, string>(parameters);
        }

        private string Get(string key)
        {
            string value;
            return parameters.TryGetValue(key, out value) ? value : null;
        }

        private string Confirmed(string key)
        {
            return logon != null && logon.ContainsKey(key) ? logon[key] : Get(key);
        }

        public string User { get { return Confirmed("USER"); } }
        public string Client { get { return Confirmed("CLIENT"); } }
        public string Language { get { return Confirmed("LANG"); } }
        public string SystemID { get { return Get("SYSID"); } }
        public string SystemNumber { get { return Get("SYSNR"); } }
        public string AppServerHost { get { return Get("ASHOST"); } }
        public string MessageServerHost { get { return Get("MSHOST"); } }
        public string LogonGroup { get { return Get("GROUP"); } }
        public string SAPRouter { get { return Get("SAPROUTER"); } }
        public string UseSAPGui { get { return Get("USE_SAPGUI"); } }
        public string Codepage { get { return Get("CODEPAGE"); } }
        public string AbapDebug { get { return Get("ABAP_DEBUG"); } }
        public string SncMode { get { return Get("SNC_MODE"); } }
        public string SncPartnerName { get { return Get("SNC_PARTNERNAME"); } }
        public string SncQOP { get { return Get("SNC_QOP"); } }
        public string SncSSO { get { return Get("SNC_SSO"); } }

        // TRACE is written as "2" or as "LEVEL2": the level is its trailing number.
        public int TraceLevel
        {
            get
            {
                string trace = (Get("TRACE") ?? "").ToUpperInvariant().Replace("LEVEL", "");
                int level;
                return int.TryParse(trace, out level) ? level : 0;
            }
        }

        public RfcSystemAttributes SystemAttributes
        {
            get
            {
                EnsureLogon();
                // The code page is the CODEPAGE parameter or the fixed 4103, rather than being
                // read from the connection as NCo does.
                return new RfcSystemAttributes(logon, Get("CODEPAGE") ?? "4103");
            }
        }

        public RfcRepository Repository { get { return new RfcRepository(this); } }

        /// <summary>
        /// Once the first logon has succeeded, Ping no longer calls the backend, whereas NCo's Ping
        /// sends a request to the partner on every call.
        /// </summary>
        public void Ping()
        {
            EnsureLogon();
        }

        internal void Invoke(IRfcFunction function)
        {
            EnsureLogon();
            Backend("Invoke", function, this);
        }

        internal bool FunctionExists(string name)
        {
            EnsureLogon();
            return (bool)Backend("FunctionExists", name);
        }

        private void EnsureLogon()
        {
            if (logon == null)
            {
                logon = (IDictionary<string, string>)Backend("Logon", new Dictionary<string, string>(parameters));
            }
        }

        private object Backend(string method, params object[] args)
        {
            string host = Get("ASHOST");
            if (string.IsNullOrEmpty(host)) host = Get("MSHOST");
            if (string.IsNullOrEmpty(host)) host = Get("GWHOST");
            bool local = host != null && (host.Equals("localhost", StringComparison.OrdinalIgnoreCase) || host == "127.0.0.1"
                || host.Equals(Environment.MachineName, StringComparison.OrdinalIgnoreCase));
            Type backend = local ? Type.GetType("BwServer.Backend, bwserver") : null;
            if (backend == null)
            {
                throw new RfcCommunicationException("partner '" + host + "' not reached");
            }
            try
            {
                return backend.GetMethod(method).Invoke(null, args);
            }
            catch (TargetInvocationException e)
            {
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }
    }

    public class RfcSystemAttributes
    {
        private readonly IDictionary<string, string> logon;

        internal RfcSystemAttributes(IDictionary<string, string> logon, string codePage)
        {
            this.logon = logon;
            CodePage = codePage;
        }

        private string Get(string key)
        {
            string value;
            return logon.TryGetValue(key, out value) ? value : null;
        }

        public string CodePage { get; private set; }
        public string SystemID { get { return Get("SYSID"); } }
        public string SystemNumber { get { return Get("SYSNR"); } }
        public string PartnerHost { get { return Get("HOST"); } }
        public string PartnerCodePage { get { return Get("CODEPAGE"); } }
        public string PartnerRelease { get { return Get("RELEASE"); } }
        public string KernelRelease { get { return Get("KERNEL_RELEASE"); } }
    }

    public class RfcRepository
    {
        private readonly RfcDestination destination;

        internal RfcRepository(RfcDestination destination) { this.destination = destination; }

        public RfcFunctionMetadata GetFunctionMetadata(string name)
        {
            if (!destination.FunctionExists(name))
            {
                throw new RfcInvalidParameterException("function module " + name + " not found in the backend");
            }
            return new RfcFunctionMetadata(name);
        }
    }
}
