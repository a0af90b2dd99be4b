// Backend stand-in: the cube data of the OLAP commands: InfoProviders, their fact rows, master data,
// hierarchies and query definitions from data/olap/, and the query views saved in the store's views/. It
// hands these out as they are; the navigation and every result is computed by the engine.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using SAP.Middleware.Connector;

namespace BwServer
{
    internal static class Cube
    {
        private static string Olap { get { return Path.Combine(Backend.DataFolder, "olap"); } }

        private static string SavedViews
        {
            get
            {
                string folder = Path.Combine(Backend.StoreFolder, "views");
                Directory.CreateDirectory(folder);
                return folder;
            }
        }

        // A data file's text, or "" with an error message when the object does not exist.
        private static string Object(NetRequest request, string path, string kind, string name)
        {
            if (name.Length > 0 && name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 && File.Exists(path)) return File.ReadAllText(path);
            request.AddMessage("E", kind + " " + name + " does not exist", "RSR_OLAP", "001");
            return "";
        }

        [NetCommand("OLAP", "GET_QUERY")]
        private static string Query(NetRequest request)
        {
            string query = request["QUERY"];
            if (query.Length == 0) // a query given by its GENUNIID only (a 3.x workbook's data provider)
                query = Directory.GetFiles(Path.Combine(Olap, "queries"), "*.xml").Select(p => XElement.Load(p))
                    .Where(q => (string)q.Attribute("GENUNIID") == request["GENUNIID"]).Select(q => (string)q.Attribute("NAME")).FirstOrDefault() ?? "";
            return Object(request, Path.Combine(Olap, "queries", query + ".xml"), "Query", query.Length > 0 ? query : request["GENUNIID"]);
        }

        [NetCommand("OLAP", "GET_INFOPROVIDER")]
        private static string InfoProvider(NetRequest request)
        {
            return Object(request, Path.Combine(Olap, request["INFOCUBE"] + ".xml"), "InfoProvider", request["INFOCUBE"]);
        }

        [NetCommand("OLAP", "GET_MASTER_DATA")]
        private static string MasterData(NetRequest request)
        {
            string path = Path.Combine(Olap, "masterdata", request["IOBJNM"] + ".xml");
            return File.Exists(path) ? File.ReadAllText(path) : new XElement("MASTERDATA", new XAttribute("IOBJNM", request["IOBJNM"])).ToString();
        }

        [NetCommand("OLAP", "GET_HIERARCHY")]
        private static string Hierarchy(NetRequest request)
        {
            return Object(request, Path.Combine(Olap, "hierarchies", request["IOBJNM"] + "." + request["HIENM"] + ".xml"), "Hierarchy", request["HIENM"]);
        }

        // The fact rows and the saved plan rows: <FACTS><COLUMNS>c1;c2;..</COLUMNS><R>v1;v2;..</R>...</FACTS>
        [NetCommand("OLAP", "GET_FACTS")]
        private static string Facts(NetRequest request)
        {
            string cube = request["INFOCUBE"];
            string file = Path.Combine(Olap, cube + ".facts.txt");
            // Facts the backend collects itself (the statistics InfoProvider) lie in the store.
            if (!File.Exists(file)) file = Path.Combine(Backend.StoreFolder, cube + ".facts.txt");
            List<string[]> rows = Backend.ReadTable(file);
            if (rows.Count == 0)
            {
                request.AddMessage("E", "InfoProvider " + cube + " has no fact rows", "RSR_OLAP", "002");
                return "";
            }
            var facts = new XElement("FACTS", new XAttribute("INFOCUBE", cube), new XElement("COLUMNS", string.Join(";", rows[0])));
            foreach (string[] row in rows.Skip(1).Concat(Planning.Rows(cube, rows[0]))) facts.Add(new XElement("R", string.Join(";", row)));
            return facts.ToString();
        }

        // A saved view's file, or null.
        private static string ViewFile(string name)
        {
            if (name.Length == 0 || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) return null;
            string path = Path.Combine(SavedViews, name + ".xml");
            return File.Exists(path) ? path : null;
        }

        // The views of a query (or InfoProvider) that are not temporary: <VIEWS><VIEW NAME TEXT OWNER QUERY INFOCUBE/>..</VIEWS>
        [NetCommand("OLAP", "GET_QUERY_VIEWS")]
        private static string QueryViews(NetRequest request)
        {
            var views = new XElement("VIEWS");
            foreach (string path in Directory.GetFiles(SavedViews, "*.xml").OrderBy(p => p, StringComparer.Ordinal))
            {
                XElement view = XElement.Load(path);
                bool sameSource = request["QUERY"].Length > 0 ? (string)view.Attribute("QUERY") == request["QUERY"] : (string)view.Attribute("INFOCUBE") == request["INFOCUBE"];
                if (!sameSource || (string)view.Attribute("TEMPORARY") == "X") continue;
                views.Add(new XElement("VIEW", view.Attributes().Where(a => a.Name != "TEMPORARY")));
            }
            return views.ToString();
        }

        // Saves the navigation DEFINITION (a NAVIGATION element) as view VIEW with TEXT, the caller as owner.
        [NetCommand("OLAP", "SAVE_VIEW")]
        private static string SaveView(NetRequest request)
        {
            string name = request["VIEW"];
            if (name.Length == 0 || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
            {
                request.AddMessage("E", "Enter a valid name for the view", "RSR_OLAP", "003");
                return "";
            }
            if (ViewFile(name) != null && request["OVERWRITE"] != "X")
            {
                request.AddMessage("E", "View " + name + " already exists", "RSR_OLAP", "004");
                return "";
            }
            XElement view = XElement.Parse(request["DEFINITION"]);
            view.SetAttributeValue("NAME", name);
            view.SetAttributeValue("TEXT", request["TEXT"]);
            view.SetAttributeValue("OWNER", request.Destination.User);
            view.SetAttributeValue("QUERY", request["QUERY"]);
            view.SetAttributeValue("INFOCUBE", request["INFOCUBE"]);
            view.SetAttributeValue("TEMPORARY", request["TEMPORARY"] == "X" ? "X" : null);
            view.Save(Path.Combine(SavedViews, name + ".xml"));
            return "";
        }

        // The definition of a query view (service property VIEW = its name) as UTF-8 XML in E_DEFINITION.
        [FunctionModule("RSB_OLAP_BICS_CONS_GET_VIEW")]
        private static void GetView(IRfcFunction function, RfcDestination destination)
        {
            string name = "";
            foreach (IRfcStructure property in function.GetTable("IT_SERVICE_DESC_PROPERTIES"))
            {
                if (property.GetString("NAME") == "VIEW") name = property.GetString("VALUE");
            }
            string path = ViewFile(name);
            IRfcTable messages = function.GetTable("ET_MESSAGE");
            if (path == null)
            {
                messages.Append();
                messages.SetValue("MSGTY", "E");
                messages.SetValue("TEXT", "View " + name + " does not exist");
                function.SetValue("E_MAX_MESSAGE_TYPE", "E");
                function.SetValue("E_DEFINITION", new byte[0]);
                return;
            }
            function.SetValue("E_DEFINITION", Encoding.UTF8.GetBytes(File.ReadAllText(path)));
            function.SetValue("E_MAX_MESSAGE_TYPE", "");
            function.SetValue("E_HAS_INPUT_VARIABLES", "");
            function.SetValue("E_REQUIRES_VARIABLE_INPUT", "");
        }
    }
}
