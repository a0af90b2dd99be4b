// Backend stand-in: the object tree that the open and save dialogs browse (function modules RSOBJS_RFC_*). Its
// objects are the InfoProviders, queries, planning functions and sequences of data/olap and the views and
// workbooks saved in the store; its folders the InfoAreas (data/objects/infoareas.txt), the roles
// (data/objects/roles.txt) and each user's favourites and history. Roles, favourites and history hold references
// to objects, kept in the store's refs.txt (at first a copy of data/objects/refs.txt).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using SAP.Middleware.Connector;

namespace BwServer
{
    internal class TreeNode
    {
        public string NodeId, ParentId, ObjType, SubObjType = "", TechName, ObjKey, Text, AttrKey = "", AttrText = "", Owner = "", Changed = "";
    }

    internal static class ObjectTree
    {
        private const int HistoryLength = 20;

        private static string Olap { get { return Path.Combine(Backend.DataFolder, "olap"); } }

        private static string Objects { get { return Path.Combine(Backend.DataFolder, "objects"); } }

        // refs.txt: folder view (ROLES, FAVORITES, HISTORY), owner (role or user), object type, object key, changed.
        private static string RefsFile
        {
            get
            {
                string path = Path.Combine(Backend.StoreFolder, "refs.txt");
                if (!File.Exists(path)) File.Copy(Path.Combine(Objects, "refs.txt"), path);
                return path;
            }
        }

        private static TreeNode Node(string type, string techName, string key, string text, string parent)
        {
            return new TreeNode { NodeId = type + ":" + techName, ParentId = parent, ObjType = type, TechName = techName, ObjKey = key, Text = text ?? "" };
        }

        private static string Digits(string time)
        {
            return new string((time ?? "").Where(char.IsDigit).ToArray());
        }

        // Every object: InfoProviders, queries, views, workbooks, planning functions and sequences, each under its folder.
        private static List<TreeNode> AllObjects()
        {
            var nodes = new List<TreeNode>();
            Dictionary<string, string> areaOf = Backend.ReadTable(Path.Combine(Objects, "infoareas.txt")).ToDictionary(r => r[0], r => r.Length > 1 ? r[1] : "");
            foreach (XElement provider in Directory.GetFiles(Olap, "*.xml").OrderBy(p => p, StringComparer.Ordinal).Select(XElement.Load).Where(x => x.Name == "INFOPROVIDER"))
            {
                string name = (string)provider.Attribute("NAME"), area;
                TreeNode node = Node("INFOPROVIDER", name, name, (string)provider.Attribute("TEXT"), areaOf.TryGetValue(name, out area) && area.Length > 0 ? "AREA:" + area : "");
                node.SubObjType = "INFOCUBE";
                node.Changed = Digits((string)provider.Attribute("LOADTIME"));
                nodes.Add(node);
            }
            Func<TreeNode, string, TreeNode> on = (node, provider) =>
            {
                node.AttrKey = provider ?? "";
                node.AttrText = nodes.Where(n => n.ObjType == "INFOPROVIDER" && n.TechName == node.AttrKey).Select(n => n.Text).FirstOrDefault() ?? "";
                return node;
            };
            foreach (XElement query in Directory.GetFiles(Path.Combine(Olap, "queries"), "*.xml").OrderBy(p => p, StringComparer.Ordinal).Select(XElement.Load))
            {
                TreeNode node = on(Node("QUERY", (string)query.Attribute("NAME"), (string)query.Attribute("GENUNIID"), (string)query.Attribute("TEXT"), "INFOPROVIDER:" + (string)query.Attribute("INFOCUBE")), (string)query.Attribute("INFOCUBE"));
                node.Owner = (string)query.Attribute("AUTHOR") ?? "";
                node.Changed = Digits((string)query.Attribute("MODTIME"));
                nodes.Add(node);
            }
            string views = Path.Combine(Backend.StoreFolder, "views");
            foreach (XElement view in (Directory.Exists(views) ? Directory.GetFiles(views, "*.xml") : new string[0]).OrderBy(p => p, StringComparer.Ordinal).Select(XElement.Load).Where(v => (string)v.Attribute("TEMPORARY") != "X"))
            {
                string query = (string)view.Attribute("QUERY") ?? "";
                TreeNode node = on(Node("VIEW", (string)view.Attribute("NAME"), (string)view.Attribute("NAME"), (string)view.Attribute("TEXT"), query.Length > 0 ? "QUERY:" + query : "INFOPROVIDER:" + (string)view.Attribute("INFOCUBE")), (string)view.Attribute("INFOCUBE"));
                node.Owner = (string)view.Attribute("OWNER") ?? "";
                nodes.Add(node);
            }
            foreach (Workbook workbook in Workbooks.All())
            {
                TreeNode node = Node("WORKBOOK", workbook.Id, workbook.Id, workbook.Title, "");
                node.Owner = workbook.Owner;
                node.Changed = workbook.Changed;
                nodes.Add(node);
            }
            XElement planning = XElement.Load(Path.Combine(Olap, "planning.xml"));
            foreach (XElement function in planning.Elements("FUNCTION"))
            {
                nodes.Add(on(Node("PLANFUNCTION", (string)function.Attribute("NAME"), (string)function.Attribute("NAME"), (string)function.Attribute("TEXT"), "INFOPROVIDER:" + (string)function.Attribute("INFOCUBE")), (string)function.Attribute("INFOCUBE")));
            }
            foreach (XElement sequence in planning.Elements("SEQUENCE"))
            {
                nodes.Add(Node("PLANSEQUENCE", (string)sequence.Attribute("NAME"), (string)sequence.Attribute("NAME"), (string)sequence.Attribute("TEXT"), ""));
            }
            return nodes;
        }

        private static IEnumerable<TreeNode> Areas()
        {
            return Backend.ReadTable(Path.Combine(Objects, "infoareas.txt")).Where(r => r.Length > 2 && r[2].Length > 0)
                .Select(r => Node("AREA", r[0], r[0], r[2], r[1].Length > 0 ? "AREA:" + r[1] : ""));
        }

        private static IEnumerable<TreeNode> Roles(string user)
        {
            return Backend.ReadTable(Path.Combine(Objects, "roles.txt"))
                .Where(r => r.Length > 2 && r[2].Split(',').Any(u => u.Trim().Equals(user, StringComparison.OrdinalIgnoreCase)))
                .Select(r => Node("ROLE", r[0], r[0], r[1], ""));
        }

        // A node is shown when it is of an asked type or a folder on the way to one.
        private static bool Folder(string type, string[] types)
        {
            return type == "AREA" || type == "ROLE" || (type == "INFOPROVIDER" && types.Intersect(new[] { "QUERY", "VIEW", "PLANFUNCTION" }).Any())
                || (type == "QUERY" && types.Contains("VIEW"));
        }

        // The objects a folder of ROLES, FAVORITES or HISTORY refers to (the history newest first).
        private static IEnumerable<TreeNode> Refs(string view, string owner, string folderId)
        {
            List<TreeNode> objects = AllObjects();
            IEnumerable<string[]> refs = Backend.ReadTable(RefsFile).Where(r => r[0] == view && r[1].Equals(owner, StringComparison.OrdinalIgnoreCase));
            if (view == "HISTORY") refs = refs.Reverse();
            foreach (string[] row in refs)
            {
                TreeNode node = objects.FirstOrDefault(n => n.ObjType == row[2] && n.ObjKey == row[3]);
                if (node == null) continue;
                node.ParentId = folderId;
                yield return node;
            }
        }

        private static string[] Types(IRfcStructure parameters)
        {
            return parameters.GetString("OBJTYPES").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        }

        private static void Message(IRfcFunction function, string text, string number)
        {
            IRfcTable messages = function.GetTable("ET_MESSAGES");
            messages.Append();
            messages.SetValue("MSGTY", "E");
            messages.SetValue("MSGID", "RSOBJS");
            messages.SetValue("MSGNO", number);
            messages.SetValue("TEXT", text);
            function.SetValue("E_SUBRC", 4);
        }

        private static void SetNode(IRfcStructure row, TreeNode node, string[] types)
        {
            row.SetValue("NODEID", node.NodeId);
            row.SetValue("PARENTID", node.ParentId);
            row.SetValue("OBJTYPE", node.ObjType);
            row.SetValue("SUBOBJTYPE", node.SubObjType);
            row.SetValue("TECHNAME", node.TechName);
            row.SetValue("OBJKEY", node.ObjKey);
            row.SetValue("TEXT", node.Text);
            row.SetValue("ATTRKEY", node.AttrKey);
            row.SetValue("ATTRTEXT", node.AttrText);
            row.SetValue("OWNER", node.Owner);
            row.SetValue("CHANGED", node.Changed);
            row.SetValue("FOLDER", Folder(node.ObjType, types) ? "X" : "");
        }

        private static void SetNodes(IRfcFunction function, IEnumerable<TreeNode> nodes, string[] types)
        {
            IRfcTable table = function.GetTable("ET_NODES");
            foreach (TreeNode node in nodes.Where(n => types.Contains(n.ObjType) || Folder(n.ObjType, types)))
            {
                table.Append();
                SetNode(table.CurrentRow, node, types);
            }
            function.SetValue("E_SUBRC", 0);
        }

        // ES_INIT_PARAMS: USER_HAS_ROLES X when the caller is assigned to a role.
        [FunctionModule("RSOBJS_RFC_INIT")]
        private static void Init(IRfcFunction function, RfcDestination destination)
        {
            function.GetStructure("ES_INIT_PARAMS").SetValue("USER_HAS_ROLES", Roles(destination.User).Any() ? "X" : "");
            function.SetValue("E_SUBRC", 0);
        }

        // The nodes of a folder (IS_PARAMS: VIEW INFOAREAS, ROLES, FAVORITES or HISTORY; NODEID, empty for the view's
        // top level) that are of the types OBJTYPES (separated by ;) or lead to one.
        [FunctionModule("RSOBJS_RFC_GET_NODES")]
        private static void GetNodes(IRfcFunction function, RfcDestination destination)
        {
            IRfcStructure parameters = function.GetStructure("IS_PARAMS");
            string view = parameters.GetString("VIEW"), nodeId = parameters.GetString("NODEID");
            IEnumerable<TreeNode> nodes;
            if (nodeId.StartsWith("ROLE:"))
            {
                string role = nodeId.Substring(5);
                nodes = Roles(destination.User).Any(r => r.TechName == role) ? Refs("ROLES", role, nodeId) : Enumerable.Empty<TreeNode>();
            }
            else if (nodeId.Length > 0)
            {
                nodes = Areas().Concat(AllObjects()).Where(n => n.ParentId == nodeId);
            }
            else if (view == "INFOAREAS")
            {
                nodes = Areas().Where(n => n.ParentId == "");
            }
            else if (view == "ROLES")
            {
                nodes = Roles(destination.User);
            }
            else if (view == "FAVORITES" || view == "HISTORY")
            {
                nodes = Refs(view, destination.User, "");
            }
            else
            {
                Message(function, "Folder view " + view + " does not exist", "001");
                return;
            }
            SetNodes(function, nodes, Types(parameters));
        }

        // The objects of the types OBJTYPES whose technical name or text holds IS_SEARCH_PARAMS-SEARCH_STRING (any case;
        // * stands for any text; empty: every object).
        [FunctionModule("RSOBJS_RFC_GET_NODES_X")]
        private static void Search(IRfcFunction function, RfcDestination destination)
        {
            string[] types = Types(function.GetStructure("IS_PARAMS"));
            string pattern = function.GetStructure("IS_SEARCH_PARAMS").GetString("SEARCH_STRING").Trim();
            if (!pattern.Contains("*")) pattern = "*" + pattern + "*";
            var match = new Regex("^" + Regex.Escape(pattern).Replace("\\*", ".*") + "$", RegexOptions.IgnoreCase);
            SetNodes(function, AllObjects().Where(n => types.Contains(n.ObjType) && (match.IsMatch(n.TechName) || match.IsMatch(n.Text)))
                .OrderBy(n => n.ObjType, StringComparer.Ordinal).ThenBy(n => n.Text, StringComparer.CurrentCultureIgnoreCase), types);
        }

        // ES_CHECK_RESULT: EXISTS X, OBJKEY, TEXT, OWNER of the object of type OBJTYPE named TECHNAME.
        [FunctionModule("RSOBJS_RFC_CHECK")]
        private static void Check(IRfcFunction function, RfcDestination destination)
        {
            IRfcStructure parameters = function.GetStructure("IS_PARAMS");
            TreeNode node = AllObjects().FirstOrDefault(n => n.ObjType == parameters.GetString("OBJTYPE") && n.TechName == parameters.GetString("TECHNAME"));
            IRfcStructure result = function.GetStructure("ES_CHECK_RESULT");
            result.SetValue("EXISTS", node == null ? "" : "X");
            if (node != null)
            {
                result.SetValue("OBJKEY", node.ObjKey);
                result.SetValue("TEXT", node.Text);
                result.SetValue("OWNER", node.Owner);
            }
            function.SetValue("E_SUBRC", 0);
        }

        // Adds (ACTION ADD) or removes (DELETE) the reference to the object OBJTYPE/OBJKEY in a folder: the role FOLDER
        // (VIEW ROLES, a role of the caller), or the caller's FAVORITES or HISTORY (the last 20). ES_NEW_NODE: the node added.
        [FunctionModule("RSOBJS_RFC_ALTER_NODE_REFS")]
        private static void AlterNodeRefs(IRfcFunction function, RfcDestination destination)
        {
            IRfcStructure parameters = function.GetStructure("IS_PARAMS");
            string view = parameters.GetString("VIEW"), type = parameters.GetString("OBJTYPE"), key = parameters.GetString("OBJKEY");
            string owner = view == "ROLES" ? parameters.GetString("FOLDER") : destination.User;
            TreeNode node = AllObjects().FirstOrDefault(n => n.ObjType == type && n.ObjKey == key);
            bool add = parameters.GetString("ACTION") == "ADD";
            if (view == "ROLES" && !Roles(destination.User).Any(r => r.TechName == owner))
            {
                Message(function, "You are not assigned to role " + owner, "002");
                return;
            }
            if (view != "ROLES" && view != "FAVORITES" && view != "HISTORY")
            {
                Message(function, "Folder view " + view + " holds no references", "003");
                return;
            }
            if (add && node == null)
            {
                Message(function, "Object " + key + " does not exist", "004");
                return;
            }
            List<string[]> rows = Backend.ReadTable(RefsFile);
            rows.RemoveAll(r => r[0] == view && r[1].Equals(owner, StringComparison.OrdinalIgnoreCase) && r[2] == type && r[3] == key);
            if (add) rows.Add(new[] { view, owner, type, key, Workbooks.Now });
            List<string[]> history = rows.Where(r => r[0] == "HISTORY" && r[1].Equals(owner, StringComparison.OrdinalIgnoreCase)).ToList();
            if (view == "HISTORY") rows.RemoveAll(r => history.Take(Math.Max(0, history.Count - HistoryLength)).Contains(r));
            File.WriteAllLines(RefsFile, rows.Select(r => string.Join("\t", r)));
            if (add)
            {
                node.ParentId = view == "ROLES" ? "ROLE:" + owner : "";
                SetNode(function.GetStructure("ES_NEW_NODE"), node, new[] { type });
            }
            function.SetValue("E_SUBRC", 0);
        }
    }
}
