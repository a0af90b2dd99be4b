// Backend stand-in: the text pool - the texts of reports (text elements) and of message classes (short
// and long texts) in each language (data/textpool.txt), asked by the front end one report or message
// class at a time.
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace BwServer
{
    internal static class TextPool
    {
        // <OBJECT NAME="..."><TEXT KEY="..." LONGTEXT="...">text</TEXT>...</OBJECT> in the caller's language.
        [NetCommand("SERVICES", "GET_TEXTPOOL")]
        private static string GetTextPool(NetRequest request)
        {
            string name = request["OBJECT"];
            return new XElement("OBJECT", new XAttribute("NAME", name),
                Backend.ReadTable(Path.Combine(Backend.DataFolder, "textpool.txt"))
                    .Where(r => r[0] == request.Destination.Language && r[1] == name)
                    .Select(r => new XElement("TEXT", new XAttribute("KEY", r[2]),
                        new XAttribute("LONGTEXT", r.Length > 4 ? r[4] : ""), r.Length > 3 ? r[3] : ""))).ToString();
        }
    }
}
