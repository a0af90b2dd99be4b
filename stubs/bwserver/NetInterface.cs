// Backend stand-in: the XML command service RSR_NET_INTERFACE. I_PARAMETER carries the parameter XML
// (<PARAMETERS><PARAMETER NAME=".." INDEX="0">value</PARAMETER>...</PARAMETERS>); its APPLICATION and CMD
// pick the static method marked [NetCommand("APPLICATION", "CMD")], whose result is returned in E_STRING.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using SAP.Middleware.Connector;

namespace BwServer
{
    // Marks a static method string (NetRequest request) as the command Cmd of Application.
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class NetCommandAttribute : Attribute
    {
        public string Application { get; private set; }
        public string Cmd { get; private set; }

        public NetCommandAttribute(string application, string cmd)
        {
            Application = application;
            Cmd = cmd;
        }
    }

    // One call of RSR_NET_INTERFACE as a command handler sees it.
    public class NetRequest
    {
        private readonly IRfcFunction function;
        private readonly Dictionary<string, SortedDictionary<int, string>> parameters = new Dictionary<string, SortedDictionary<int, string>>(StringComparer.OrdinalIgnoreCase);

        internal NetRequest(IRfcFunction function, RfcDestination destination)
        {
            this.function = function;
            Destination = destination;
            foreach (XElement p in XElement.Parse(function.GetString("I_PARAMETER")).Elements("PARAMETER"))
            {
                string name = (string)p.Attribute("NAME");
                if (!parameters.ContainsKey(name)) parameters[name] = new SortedDictionary<int, string>();
                parameters[name][(int?)p.Attribute("INDEX") ?? 0] = p.Value;
            }
        }

        // The caller's connection: User, Client, Language.
        public RfcDestination Destination { get; private set; }

        // A parameter's value at an index, "" when absent.
        public string this[string name, int index = 0]
        {
            get
            {
                string value;
                return parameters.ContainsKey(name) && parameters[name].TryGetValue(index, out value) ? value : "";
            }
        }

        public bool Exists(string name) { return parameters.ContainsKey(name); }

        // All values of a parameter, by index.
        public IDictionary<int, string> List(string name)
        {
            return parameters.ContainsKey(name) ? parameters[name] : new SortedDictionary<int, string>();
        }

        // A table that goes along with the request (e.g. IT_STATISTIC_INFO).
        public IRfcTable Table(string name) { return function.GetTable(name); }

        // C_BINARY, read and written.
        public byte[] Binary
        {
            get { return function.GetValue("C_BINARY") as byte[]; }
            set { function.SetValue("C_BINARY", value); }
        }

        // Adds a row to ET_MESSAGES (type S, I, W, E or A).
        public void AddMessage(string type, string text, string id = "", string number = "")
        {
            IRfcTable messages = function.GetTable("ET_MESSAGES");
            messages.Append();
            messages.SetValue("MSGTY", type);
            messages.SetValue("MSGID", id);
            messages.SetValue("MSGNO", number);
            messages.SetValue("TEXT", text);
        }
    }

    internal static class NetInterface
    {
        private static Dictionary<string, MethodInfo> commands;

        [FunctionModule("RSR_NET_INTERFACE")]
        private static void Dispatch(IRfcFunction function, RfcDestination destination)
        {
            var request = new NetRequest(function, destination);
            string key = request["APPLICATION"] + "/" + request["CMD"];
            commands = commands ?? Backend.Handlers<NetCommandAttribute>(a => a.Application + "/" + a.Cmd);
            if (!commands.ContainsKey(key))
            {
                throw new RfcAbapException("COMMAND_NOT_SUPPORTED", "Command " + key + " is not supported");
            }
            function.GetTable("ET_MESSAGES");
            function.SetValue("E_STRING", (string)Backend.Handle(commands[key], request) ?? "");
        }
    }
}
