// Stand-in for the RFC connector (SAP.Middleware.Connector): the logon parameters of a destination.
using System.Collections.Generic;
using System.Linq;

namespace SAP.Middleware.Connector
{
    // A string-to-string set; Add throws on a key that is already there.
    public class RfcConfigParameters : Dictionary<string, string>
    {
        public const string User = "USER";
        public const string Password = "PASSWD";
        public const string Client = "CLIENT";
        public const string Language = "LANG";
        public const string SystemID = "SYSID";
        public const string SystemNumber = "SYSNR";
        public const string GatewayHost = "GWHOST";
        public const string MessageServerHost = "MSHOST";

        public override string ToString()
        {
            return string.Join(" ", this.Select(p => p.Key + "=" + (p.Key == Password ? "***" : p.Value)));
        }
    }
}
