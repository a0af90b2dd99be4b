// Backend stand-in: currency translation data, planning functions and sequences, plan status, and the plan
// data store. RSFEC_DATA_WRITE keeps written plan rows in the store (plan/<INFOCUBE>.txt) and GET_FACTS hands
// them out with the InfoProvider's fact rows, so a later read returns them. The engine does the planning.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SAP.Middleware.Connector;

namespace BwServer
{
    internal static class Planning
    {
        private static string Olap { get { return Path.Combine(Backend.DataFolder, "olap"); } }

        private static string PlanFile(string infoCube)
        {
            string folder = Path.Combine(Backend.StoreFolder, "plan");
            Directory.CreateDirectory(folder);
            return Path.Combine(folder, infoCube + ".txt");
        }

        // The saved plan rows of an InfoProvider in the order of the given fact columns ("" for a missing field).
        internal static IEnumerable<string[]> Rows(string infoCube, string[] columns)
        {
            List<string[]> rows = Backend.ReadTable(PlanFile(infoCube));
            if (rows.Count == 0) return new string[0][];
            string[] header = rows[0];
            return rows.Skip(1).Select(r => columns.Select(c => Array.IndexOf(header, c)).Select(i => i >= 0 && i < r.Length ? r[i] : "").ToArray()).ToList();
        }

        // I_T_DATA: one row per field of a plan record (INFOCUBE, RECORD, FIELDNM, VALUE); E_SUBRC 0.
        [FunctionModule("RSFEC_DATA_WRITE")]
        private static void DataWrite(IRfcFunction function, RfcDestination destination)
        {
            var records = function.GetTable("I_T_DATA")
                .GroupBy(r => new { Cube = r.GetString("INFOCUBE"), Record = r.GetString("RECORD") });
            foreach (var cube in records.GroupBy(r => r.Key.Cube))
            {
                string path = PlanFile(cube.Key);
                List<string[]> rows = Backend.ReadTable(path);
                List<string> header = rows.Count > 0 ? rows[0].ToList() : cube.SelectMany(r => r.Select(f => f.GetString("FIELDNM"))).Distinct().ToList();
                if (rows.Count == 0) File.WriteAllText(path, string.Join("\t", header) + Environment.NewLine);
                foreach (var record in cube)
                {
                    var values = record.ToDictionary(f => f.GetString("FIELDNM"), f => f.GetString("VALUE"));
                    File.AppendAllText(path, string.Join("\t", header.Select(h => values.ContainsKey(h) ? values[h] : "")) + Environment.NewLine);
                }
            }
            function.SetValue("E_SUBRC", 0);
        }

        // <CURRENCYTRANSLATION> with CURRENCY, TRANSLATION and RATE elements (data/olap/currency.xml).
        [NetCommand("OLAP", "GET_CURRENCY_TRANSLATION")]
        private static string CurrencyTranslation(NetRequest request)
        {
            return File.ReadAllText(Path.Combine(Olap, "currency.xml"));
        }

        private static XElement Definition(NetRequest request, string kind, string name)
        {
            XElement found = XElement.Load(Path.Combine(Olap, "planning.xml")).Elements(kind).FirstOrDefault(e => (string)e.Attribute("NAME") == name);
            if (found == null) request.AddMessage("E", "Planning " + kind.ToLowerInvariant() + " " + name + " does not exist", "RSPLAN", "001");
            return found;
        }

        [NetCommand("OLAP", "GET_PLANNING_FUNCTION")]
        private static string Function(NetRequest request)
        {
            XElement function = Definition(request, "FUNCTION", request["PLANNING_FUNCTION_NAME"]);
            return function == null ? "" : function.ToString();
        }

        [NetCommand("OLAP", "GET_PLANNING_SEQUENCE")]
        private static string Sequence(NetRequest request)
        {
            XElement sequence = Definition(request, "SEQUENCE", request["PLANNING_SEQUENCE_NAME"]);
            return sequence == null ? "" : sequence.ToString();
        }

        // The variables of planning functions as a serialized page: <PAGE><VariableContainer><Definitions>...
        private static string VariablePage(IEnumerable<XElement> functions)
        {
            var definitions = new XElement("Definitions");
            foreach (XElement variable in functions.Where(f => f != null).SelectMany(f => f.Elements("VARIABLE")))
            {
                definitions.Add(new XElement("BExDeSer_VariableDefinition",
                    new XElement("VNAM", (string)variable.Attribute("VNAM")), new XElement("VTXT", (string)variable.Attribute("VTXT")),
                    new XElement("IOBJNM", (string)variable.Attribute("IOBJNM"))));
            }
            return new XElement("PAGE", new XElement("VariableContainer", definitions)).ToString();
        }

        [NetCommand("SERVICES", "GET_PF_VARIABLES")]
        private static string FunctionVariables(NetRequest request)
        {
            return VariablePage(new[] { Definition(request, "FUNCTION", request["PLANNING_FUNCTION_NAME"]) });
        }

        [NetCommand("SERVICES", "GET_PS_VARIABLES")]
        private static string SequenceVariables(NetRequest request)
        {
            XElement sequence = Definition(request, "SEQUENCE", request["PLANNING_SEQUENCE_NAME"]);
            if (sequence == null) return "";
            return VariablePage(sequence.Elements("STEP").Select(s => Definition(request, "FUNCTION", (string)s.Attribute("FUNCTION"))));
        }

        // Sets a plan's status: a row PLAN_ID, SESSION_ID, AREA, STATUS, user in the store's planstatus.txt.
        [NetCommand("OLAP", "SET_STATUS")]
        private static string SetStatus(NetRequest request)
        {
            File.AppendAllText(Path.Combine(Backend.StoreFolder, "planstatus.txt"),
                string.Join("\t", request["PLAN_ID"], request["SESSION_ID"], request["AREA"], request["STATUS"], request.Destination.User) + Environment.NewLine);
            return "";
        }
    }
}
