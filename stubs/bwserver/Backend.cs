// Backend stand-in: one process-wide backend that the RFC connector stand-in (sapnco) calls by reflection.
// It logs users on and hands each function module to the static method marked [FunctionModule("NAME")].
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using SAP.Middleware.Connector;

namespace BwServer
{
    public static class Backend
    {
        private static Dictionary<string, MethodInfo> functionModules;

        // Beside the original assembly, also when a test runner runs a shadow copy.
        public static string DataFolder
        {
            get { return Path.Combine(Path.GetDirectoryName(new Uri(typeof(Backend).Assembly.CodeBase).LocalPath), "data"); }
        }

        // What the add-in saves: BWSERVER_STORE, else <temp>/bwserver-store.
        public static string StoreFolder
        {
            get
            {
                string folder = Environment.GetEnvironmentVariable("BWSERVER_STORE");
                if (string.IsNullOrEmpty(folder)) folder = Path.Combine(Path.GetTempPath(), "bwserver-store");
                Directory.CreateDirectory(folder);
                return folder;
            }
        }

        // The rows of a tab-separated file; lines starting with # are comments. A missing file has no rows.
        public static List<string[]> ReadTable(string path)
        {
            if (!File.Exists(path)) return new List<string[]>();
            return File.ReadAllLines(path).Where(l => l.Length > 0 && !l.StartsWith("#")).Select(l => l.Split('\t')).ToList();
        }

        // A value of data/system.txt (SYSID, SYSNR, HOST, RELEASE, ...), "" when absent.
        public static string SystemValue(string key)
        {
            string[] row = ReadTable(Path.Combine(DataFolder, "system.txt")).FirstOrDefault(r => r[0] == key);
            return row != null && row.Length > 1 ? row[1] : "";
        }

        // Called by the connector at the first Ping or call of a destination: checks user, password and
        // client and returns what the backend confirms (USER, CLIENT, LANG and the system attributes).
        public static IDictionary<string, string> Logon(IDictionary<string, string> parameters)
        {
            Func<string, string> get = k => parameters.ContainsKey(k) ? parameters[k] ?? "" : "";
            BackendUser user = get("PASSWD").Length == 0 && get("MYSAPSSO2").Length > 0
                ? BackendUser.FromTicket(get("MYSAPSSO2"))
                : BackendUser.Check(get("CLIENT"), get("USER"), get("PASSWD"));
            var confirmed = new Dictionary<string, string>
            {
                { "USER", user.Name }, { "CLIENT", user.Client },
                { "LANG", get("LANG").Length > 0 ? get("LANG").ToUpperInvariant() : user.Language },
            };
            foreach (string key in new[] { "SYSID", "SYSNR", "HOST", "RELEASE", "KERNEL_RELEASE", "CODEPAGE" })
            {
                confirmed[key] = SystemValue(key);
            }
            return confirmed;
        }

        public static bool FunctionExists(string name)
        {
            return FunctionModules.ContainsKey(name);
        }

        public static void Invoke(IRfcFunction function, RfcDestination destination)
        {
            Handle(FunctionModules[function.Metadata.Name], function, destination);
        }

        // Runs a handler; an exception it throws reaches the caller as is.
        internal static object Handle(MethodInfo handler, params object[] args)
        {
            try
            {
                return handler.Invoke(null, args);
            }
            catch (TargetInvocationException e)
            {
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }

        // Every static method of this assembly that carries an attribute of type T, by the attribute's key.
        internal static Dictionary<string, MethodInfo> Handlers<T>(Func<T, string> key) where T : Attribute
        {
            var handlers = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
            foreach (MethodInfo method in typeof(Backend).Assembly.GetTypes()
                .SelectMany(t => t.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)))
            {
                foreach (T attribute in method.GetCustomAttributes(typeof(T), false))
                {
                    handlers.Add(key(attribute), method);
                }
            }
            return handlers;
        }

        private static Dictionary<string, MethodInfo> FunctionModules
        {
            get { return functionModules ?? (functionModules = Handlers<FunctionModuleAttribute>(a => a.Name)); }
        }
    }

    // Marks a static method (IRfcFunction function, RfcDestination destination) as the function module Name.
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class FunctionModuleAttribute : Attribute
    {
        public string Name { get; private set; }

        public FunctionModuleAttribute(string name) { Name = name; }
    }
}
