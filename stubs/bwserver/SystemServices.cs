// Backend stand-in: what the communication layer asks of a system - which function modules exist, the
// system information and its property bag, the debug level, statistics steps, the installed components,
// the control texts of older releases and the messages collected in a session. Every system number has
// its own components (data/components.txt) and system information (data/systeminfo.txt).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Linq;
using SAP.Middleware.Connector;

namespace BwServer
{
    /// <summary>
    /// Serves system-level function modules and net commands from tab-separated data and store
    /// files, keeping per-logon state in a Session that a ConditionalWeakTable ties to the
    /// RfcDestination object, created empty on first use. GET_SYSTEM_INFORMATION records the
    /// statistics switch, front-end tool and optional debug level that later statistics and debug
    /// commands read. Messages from invalid debug levels build up in the session until
    /// RSZ_X_MESSAGES_GET with I_MODE 1 clears them. Rows match the caller when both system numbers
    /// parse to the same integer, so "00" matches "0".
    /// </summary>
    public static class SystemServices
    {
        // What the backend keeps for one logon.
        private class Session
        {
            public string DebugLevel;
            public bool KeepStatistic;
            public string FrontendTool = "";
            public readonly List<string[]> Messages = new List<string[]>();
        }

        private static readonly ConditionalWeakTable<RfcDestination, Session> sessions = new ConditionalWeakTable<RfcDestination, Session>();

        private static Session SessionOf(RfcDestination destination) { return sessions.GetOrCreateValue(destination); }

        // Collects a message in the caller's session: RSZ_X_MESSAGES_GET returns what was collected.
        public static void Collect(RfcDestination destination, string type, string id, string number, string text)
        {
            SessionOf(destination).Messages.Add(new[] { id, number, type, text });
        }

        private static bool SameSystem(string systemNumber, RfcDestination destination)
        {
            int a, b;
            return int.TryParse(systemNumber, out a) && int.TryParse(destination.SystemNumber, out b) && a == b;
        }

        // Rows of a data file whose first column is the caller's system number, without that column; the store's
        // file of the same name adds the rows an administrator set (e.g. the switches of the property bag).
        private static List<string[]> SystemRows(string file, RfcDestination destination)
        {
            return Backend.ReadTable(Path.Combine(Backend.DataFolder, file)).Concat(Backend.ReadTable(Path.Combine(Backend.StoreFolder, file)))
                .Where(r => SameSystem(r[0], destination)).Select(r => r.Skip(1).ToArray()).ToList();
        }

        private static string Info(RfcDestination destination, string name)
        {
            string[] row = SystemRows("systeminfo.txt", destination).FirstOrDefault(r => r[0] == "MEMBER" && r[1] == name);
            return row != null && row.Length > 2 ? row[2] : "";
        }

        [FunctionModule("FUNCTION_EXISTS")]
        private static void FunctionExists(IRfcFunction function, RfcDestination destination)
        {
            string name = function.GetString("FUNCNAME");
            string[] rule = Backend.ReadTable(Path.Combine(Backend.DataFolder, "functions.txt")).FirstOrDefault(r => r[0] == name);
            bool exists = rule == null ? Backend.FunctionExists(name)
                : SystemRows("components.txt", destination).Any(c => c[0] == rule[1] && int.Parse(c[1]) >= int.Parse(rule[2]));
            if (!exists) throw new RfcAbapException("FUNCTION_NOT_EXIST", "Function module " + name + " does not exist");
        }

        [NetCommand("SERVICES", "GET_SYSTEM_INFORMATION")]
        private static string SystemInformation(NetRequest request)
        {
            RfcDestination destination = request.Destination;
            Session session = SessionOf(destination);
            session.KeepStatistic = request["KEEP_STATISTIC"] == "X";
            session.FrontendTool = request["FRONTEND_TOOL"] + " " + request["FRONTEND_TOOL_VERSION"];
            if (request.Exists("DEBUG_LEVEL")) SetDebugLevel(request, request["DEBUG_LEVEL"]);
            var members = new XElement("MEMBERS",
                new XElement("LANGU", destination.Language), new XElement("BWUSER", destination.User),
                new XElement("CLIENT", destination.Client), new XElement("SYSID", Backend.SystemValue("SYSID")),
                new XElement("HOST", Backend.SystemValue("HOST")),
                new XElement("GUI_ATTACHED", destination.UseSAPGui == "1" || destination.UseSAPGui == "2" ? "X" : ""),
                new XElement("USER_DEBUG_SETTING", Info(destination, "USER_DEBUG_SETTING")),
                new XElement("CURRENT_DEBUG_SETTING", CurrentDebugLevel(destination)));
            foreach (string[] row in SystemRows("systeminfo.txt", destination).Where(r => r[0] == "MEMBER" && r[1] != "USER_DEBUG_SETTING"))
            {
                members.Add(new XElement(row[1], row.Length > 2 ? row[2] : ""));
            }
            string[] defaultWorkbook = DefaultWorkbook(destination);
            members.Add(new XElement("DEFAULT_WORKBOOK", defaultWorkbook[0]), new XElement("DEFAULT_WORKBOOK_TITLE", defaultWorkbook[1]));
            members.Add(new XElement("PROPERTY_BAG", SystemRows("systeminfo.txt", destination).Where(r => r[0] == "PROPERTY")
                .Select(r => new XElement("RSFRONTENDINIT", new XElement("ID", r[1]), new XElement("DATA", r.Length > 2 ? r[2] : "")))));
            return new XElement("SYSTEM_INFORMATION", members).ToString();
        }

        // The user's default workbook, else the global one (store file defaultworkbooks.txt: user or *, id, title).
        private static string[] DefaultWorkbook(RfcDestination destination)
        {
            List<string[]> rows = Backend.ReadTable(Path.Combine(Backend.StoreFolder, "defaultworkbooks.txt"));
            string[] row = rows.LastOrDefault(r => r[0].Equals(destination.User, StringComparison.OrdinalIgnoreCase))
                ?? rows.LastOrDefault(r => r[0] == "*");
            return row != null && row.Length > 2 ? new[] { row[1], row[2] } : new[] { "", "" };
        }

        private static string CurrentDebugLevel(RfcDestination destination)
        {
            return SessionOf(destination).DebugLevel ?? Info(destination, "USER_DEBUG_SETTING");
        }

        private static void SetDebugLevel(NetRequest request, string level)
        {
            if (level.Length == 1 && "1234".Contains(level))
            {
                SessionOf(request.Destination).DebugLevel = level;
                return;
            }
            string text = "Debug level " + level + " is not valid: use 1 to 4";
            request.AddMessage("E", text, "RS_FRONTEND_INIT", "010");
            Collect(request.Destination, "E", "RS_FRONTEND_INIT", "010", text);
        }

        [NetCommand("SERVICES", "DEBUG_LEVEL_GET")]
        private static string DebugLevelGet(NetRequest request)
        {
            return new XElement("OUTPUT", new XElement("user_setting", Info(request.Destination, "USER_DEBUG_SETTING")),
                new XElement("current_probclass", CurrentDebugLevel(request.Destination))).ToString();
        }

        [NetCommand("SERVICES", "DEBUG_LEVEL_SET")]
        private static string DebugLevelSet(NetRequest request)
        {
            SetDebugLevel(request, request["DEBUG_LEVEL"]);
            return "";
        }

        // The query that reports on the statistics kept for the session.
        [NetCommand("SERVICES", "STAT_PREPARE")]
        private static string StatisticPrepare(NetRequest request)
        {
            if (!SessionOf(request.Destination).KeepStatistic)
            {
                request.AddMessage("W", "Statistics are not kept for this session", "RS_FRONTEND_INIT", "011");
            }
            return Info(request.Destination, "STATISTICS_QUERY");
        }

        // Ends a statistics step: when the session keeps statistics, every front-end event it brought
        // (table IT_STATISTIC_INFO) becomes a fact row of the statistics InfoProvider 0BWTC_STAT, kept in
        // the store (0BWTC_STAT.facts.txt), which the statistics query reports on.
        [NetCommand("SERVICES", "STAT_STEP_CLOSE")]
        private static string StatisticStepClose(NetRequest request)
        {
            Session session = SessionOf(request.Destination);
            if (!session.KeepStatistic) return "";
            string facts = Path.Combine(Backend.StoreFolder, "0BWTC_STAT.facts.txt");
            if (!File.Exists(facts)) File.WriteAllText(facts, "0BWTC_USER\t0BWTC_TOOL\t0BWTC_EVENT\t0BWTC_HANDLETP\t0BWTC_TIME\t0BWTC_BYTES\t0BWTC_COUNT" + Environment.NewLine);
            foreach (IRfcStructure e in request.Table("IT_STATISTIC_INFO"))
            {
                File.AppendAllText(facts, string.Join("\t", request.Destination.User, session.FrontendTool, e.GetString("EVENTID"),
                    e.GetString("HANDLETP"), e.GetString("EVTIME"), e.GetString("BYTES"), "1") + Environment.NewLine);
            }
            return "";
        }

        [FunctionModule("RSZ_X_SCSI_GET_SYSTEM_INFO")]
        private static void ComponentInformation(IRfcFunction function, RfcDestination destination)
        {
            function.SetValue("E_SYSTEM_ID", Backend.SystemValue("SYSID"));
            function.SetValue("E_CLIENT", destination.Client);
            function.SetValue("E_HOST", Backend.SystemValue("HOST"));
            function.SetValue("E_RELEASE", Info(destination, "SYSAPRL"));
            function.SetValue("E_KERNEL_RELEASE", Backend.SystemValue("KERNEL_RELEASE"));
            function.SetValue("E_CODEPAGE", Backend.SystemValue("CODEPAGE"));
            IRfcTable components = function.GetTable("ET_CVERS");
            foreach (string[] row in SystemRows("components.txt", destination))
            {
                components.Append();
                components.SetValue("COMPONENT", row[0]);
                components.SetValue("RELEASE", row[1]);
                components.SetValue("EXTRELEASE", row[2]);
            }
        }

        // The system information of older releases: control texts (user, language, client, host, system,
        // release), the export parameters and the folder tree (TREE rows of data/systeminfo.txt).
        [FunctionModule("RSZ_X_CONTROL_TEXTS_GET")]
        private static void ControlTexts(IRfcFunction function, RfcDestination destination)
        {
            var texts = new[]
            {
                new[] { "SYUNAME", destination.User }, new[] { "SYLANGUISO", destination.Language },
                new[] { "SYMANDT", destination.Client }, new[] { "SYHOST", Backend.SystemValue("HOST") },
                new[] { "SYSYSID", Backend.SystemValue("SYSID") }, new[] { "SYSAPRL", Info(destination, "SYSAPRL") },
            };
            IRfcTable controlTexts = function.GetTable("ET_CONTROL_TEXTS");
            foreach (string[] text in texts)
            {
                controlTexts.Append();
                controlTexts.SetValue("TARGETID", text[0]);
                controlTexts.SetValue("CAPTION", text[1]);
            }
            IRfcTable eparams = function.GetTable("ET_EPARAMS");
            eparams.Append();
            foreach (string name in new[] { "SERVER_VERSION", "LOG_SYS_NAME", "BROADCASTER_AVAILABLE", "CTO_DLG_ACTIVE",
                "HTTPS_PREFIX", "PORTAL50_AVAILABLE", "PORTAL_AVAILABLE", "WAD_START_AUTH" })
            {
                eparams.SetValue(name, Info(destination, name));
            }
            IRfcTable tree = function.GetTable("ET_TREE");
            foreach (string[] row in SystemRows("systeminfo.txt", destination).Where(r => r[0] == "TREE"))
            {
                tree.Append();
                tree.SetValue("NODEID", row[1]);
                tree.SetValue("TEXT", row.Length > 2 ? row[2] : "");
            }
            function.SetValue("E_CAPTION", Backend.SystemValue("SYSID") + " " + destination.Client);
            function.SetValue("E_SHOW_FOLDERS", Info(destination, "SHOW_FOLDERS"));
            function.SetValue("E_SHOW_HISTORY", Info(destination, "SHOW_HISTORY"));
            function.SetValue("E_COUNT", texts.Length);
        }

        // The messages collected in the session, oldest first; I_MODE 1 also empties the collection.
        [FunctionModule("RSZ_X_MESSAGES_GET")]
        private static void Messages(IRfcFunction function, RfcDestination destination)
        {
            List<string[]> collected = SessionOf(destination).Messages;
            IRfcTable messages = function.GetTable("ET_MESSAGES");
            foreach (string[] message in collected)
            {
                messages.Append();
                messages.SetValue("ARBGB", message[0]);
                messages.SetValue("TXTNR", message[1]);
                messages.SetValue("MSGTY", message[2]);
                messages.SetValue("TEXT", message[3]);
            }
            if (function.GetString("I_MODE") == "1") collected.Clear();
            function.SetValue("E_SUBRC", 0);
        }
    }
}
