// Backend stand-in: the workbooks the add-in keeps on the server (RSR_NET_INTERFACE: SAVE_NEW_WORKBOOK,
// SAVE_EXISTING_WORKBOOK, OPEN, GET_WORKBOOK_*, REMOVE_PERSONALIZED_WORKBOOK, SET_DEFAULT_WORKBOOK). A workbook's
// file is kept as the add-in sends it in the store's workbooks/ folder (<id>.wb, a user's personalized copy
// <id>.<USER>.wb), its properties in workbooks.txt; the default workbooks in defaultworkbooks.txt.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace BwServer
{
    internal class Workbook
    {
        public string Id, Title, Owner, Extension, Size, Changed, Queries, Views;
        public int Revision;
    }

    internal static class Workbooks
    {
        private static string Folder
        {
            get
            {
                string folder = Path.Combine(Backend.StoreFolder, "workbooks");
                Directory.CreateDirectory(folder);
                return folder;
            }
        }

        private static string PropertiesFile { get { return Path.Combine(Backend.StoreFolder, "workbooks.txt"); } }

        internal static string Now { get { return DateTime.UtcNow.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture); } }

        // Every stored workbook (workbooks.txt: id, title, owner, extension code, file size, revision, changed, GENUNIIDs, views).
        internal static List<Workbook> All()
        {
            return Backend.ReadTable(PropertiesFile).Select(r => new Workbook
            {
                Id = r[0], Title = r[1], Owner = r[2], Extension = r[3], Size = r[4], Revision = int.Parse(r[5]),
                Changed = r[6], Queries = r[7], Views = r[8],
            }).ToList();
        }

        private static void Write(IEnumerable<Workbook> workbooks)
        {
            File.WriteAllLines(PropertiesFile, workbooks.Select(w => string.Join("\t", w.Id, w.Title, w.Owner, w.Extension, w.Size,
                w.Revision.ToString(CultureInfo.InvariantCulture), w.Changed, w.Queries, w.Views)));
        }

        private static Workbook Find(string id)
        {
            return All().FirstOrDefault(w => w.Id == id);
        }

        // The workbook as the caller gets it from OPEN: with the caller's personalized copy, that copy's file size.
        private static Workbook Find(NetRequest request)
        {
            Workbook workbook = Find(request["WORKBOOK_ID"]);
            string personal = PersonalCopy(workbook, request);
            if (personal != null) workbook.Size = new FileInfo(personal).Length.ToString(CultureInfo.InvariantCulture);
            return workbook;
        }

        // The caller's personalized copy of the workbook; null when it has none.
        private static string PersonalCopy(Workbook workbook, NetRequest request)
        {
            string path = workbook == null ? null : FilePath(workbook.Id, request.Destination.User);
            return File.Exists(path) ? path : null;
        }

        private static string FilePath(string id, string user = null)
        {
            return Path.Combine(Folder, id + (user == null ? "" : "." + user) + ".wb");
        }

        // Takes the file (C_BINARY) and the properties the add-in sends along.
        private static void Store(NetRequest request, Workbook workbook)
        {
            byte[] file = request.Binary ?? new byte[0];
            if (request.Exists("WORKBOOK_TITLE")) workbook.Title = request["WORKBOOK_TITLE"].Replace('\t', ' ').Replace('\r', ' ').Replace('\n', ' ');
            workbook.Extension = request.Exists("WORKBOOK_FILE_EXT") ? request["WORKBOOK_FILE_EXT"] : "00";
            workbook.Size = request.Exists("WORKBOOK_FILE_SIZE") ? request["WORKBOOK_FILE_SIZE"] : file.Length.ToString(CultureInfo.InvariantCulture);
            workbook.Changed = Now;
            workbook.Queries = string.Join(",", request.List("GENUNIID").Values);
            workbook.Views = string.Join(",", request.List("VIEWNM").Values);
            File.WriteAllBytes(FilePath(workbook.Id), file);
        }

        // A new workbook, or (Save As onto a workbook the user picked) a new revision of an existing one.
        [NetCommand("SAVE_NEW_WORKBOOK", "")]
        private static string SaveNew(NetRequest request)
        {
            string id = request["WORKBOOK_ID"];
            if (id.Length == 0 || id.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || request["WORKBOOK_TITLE"].Trim().Length == 0)
            {
                request.AddMessage("E", "Enter a title for the workbook", "RSR_EXCEL", "101");
                return "";
            }
            List<Workbook> workbooks = All();
            Workbook workbook = workbooks.FirstOrDefault(w => w.Id == id);
            if (workbook == null) workbooks.Add(workbook = new Workbook { Id = id, Owner = request.Destination.User });
            workbook.Revision++;
            Store(request, workbook);
            Write(workbooks);
            return "";
        }

        // Replaces the file; a revision older than the stored one is refused and the stored revision returned.
        // WORKBOOK_PERSONALIZE X keeps the file as the caller's personalized copy instead.
        [NetCommand("SAVE_EXISTING_WORKBOOK", "")]
        private static string SaveExisting(NetRequest request)
        {
            List<Workbook> workbooks = All();
            Workbook workbook = workbooks.FirstOrDefault(w => w.Id == request["WORKBOOK_ID"]);
            if (workbook == null)
            {
                request.AddMessage("E", "Workbook " + request["WORKBOOK_ID"] + " does not exist", "RSR_EXCEL", "102");
                return "";
            }
            if (request["WORKBOOK_PERSONALIZE"] == "X")
            {
                File.WriteAllBytes(FilePath(workbook.Id, request.Destination.User), request.Binary ?? new byte[0]);
                return "";
            }
            int revision;
            int.TryParse(request["WORKBOOK_REVISION"], out revision);
            if (revision != 0 && revision <= workbook.Revision) return workbook.Revision.ToString(CultureInfo.InvariantCulture);
            workbook.Revision = revision != 0 ? revision : workbook.Revision + 1;
            Store(request, workbook);
            Write(workbooks);
            return "";
        }

        // The file in C_BINARY (the caller's personalized copy first; none: empty) and the revision.
        [NetCommand("OPEN", "")]
        private static string Open(NetRequest request)
        {
            Workbook workbook = Find(request["WORKBOOK_ID"]);
            string path = workbook == null ? null : PersonalCopy(workbook, request) ?? FilePath(workbook.Id);
            request.Binary = path != null && File.Exists(path) ? File.ReadAllBytes(path) : new byte[0];
            return workbook == null ? "" : workbook.Revision.ToString(CultureInfo.InvariantCulture);
        }

        [NetCommand("GET_WORKBOOK_PROPERTIES", "")]
        private static string Properties(NetRequest request)
        {
            Workbook workbook = Find(request);
            if (workbook == null) return "";
            return new XElement("WORKBOOK_PROPERTIES", new XElement("WORKBOOKS", new XElement("WORKBOOK", new XAttribute("ID", workbook.Id),
                new XElement("EXTENSION", workbook.Extension), new XElement("FILESIZE", workbook.Size), new XElement("DESCRIPTION", workbook.Title),
                new XElement("TIMESTMP", workbook.Changed), new XElement("SYS_TIMESTMP", Now)))).ToString();
        }

        // The extension code, the file size or the title ("" for an unknown workbook).
        [NetCommand("GET_WORKBOOK_FILE_EXT", "")]
        [NetCommand("GET_WORKBOOK_FILE_SIZE", "")]
        [NetCommand("SERVICES", "GET_WORKBOOK_DESCRIPTION")]
        private static string Property(NetRequest request)
        {
            Workbook workbook = Find(request);
            if (workbook == null) return "";
            return request["APPLICATION"] == "GET_WORKBOOK_FILE_EXT" ? workbook.Extension : request["APPLICATION"] == "GET_WORKBOOK_FILE_SIZE" ? workbook.Size : workbook.Title;
        }

        [NetCommand("REMOVE_PERSONALIZED_WORKBOOK", "")]
        private static string RemovePersonalized(NetRequest request)
        {
            Workbook workbook = Find(request["WORKBOOK_ID"]);
            if (workbook != null) File.Delete(FilePath(workbook.Id, request.Destination.User));
            return "";
        }

        // A row of defaultworkbooks.txt (USER, or * with GLOBAL X; the workbook; its title), which GET_SYSTEM_INFORMATION
        // reads; DEFAULT_WORKBOOK "" means no default workbook. Without DEFAULT_WORKBOOK the owner's rows are removed,
        // so that the global (standard) default applies again.
        [NetCommand("", "SET_DEFAULT_WORKBOOK")]
        private static string SetDefault(NetRequest request)
        {
            string owner = request["GLOBAL"] == "X" ? "*" : request["USER"].Length > 0 ? request["USER"] : request.Destination.User;
            string path = Path.Combine(Backend.StoreFolder, "defaultworkbooks.txt");
            List<string[]> rows = Backend.ReadTable(path).Where(r => !r[0].Equals(owner, StringComparison.OrdinalIgnoreCase)).ToList();
            if (request.Exists("DEFAULT_WORKBOOK"))
            {
                Workbook workbook = Find(request["DEFAULT_WORKBOOK"]);
                rows.Add(new[] { owner, request["DEFAULT_WORKBOOK"], workbook == null ? "" : workbook.Title });
            }
            File.WriteAllLines(path, rows.Select(r => string.Join("\t", r)));
            return "";
        }
    }
}
