// Backend stand-in: the add-in's themes (cell style sets), kept as one XML document in the store.
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace BwServer
{
    internal static class Themes
    {
        private static string StoreFile { get { return Path.Combine(Backend.StoreFolder, "themes.xml"); } }

        private static XElement Load()
        {
            return File.Exists(StoreFile) ? XElement.Load(StoreFile) : new XElement("THEMES");
        }

        // Every logged-on user may change the themes.
        [NetCommand("SERVICES", "GET_THEMES")]
        private static string GetThemes(NetRequest request)
        {
            XElement themes = Load();
            themes.SetAttributeValue("AUTHORIZED", "X");
            return themes.ToString();
        }

        [NetCommand("SERVICES", "SET_THEMES")]
        private static string SetThemes(NetRequest request)
        {
            XElement.Parse(request["THEMES"]).Save(StoreFile);
            return "";
        }

        [NetCommand("SERVICES", "DELETE_THEME")]
        private static string DeleteTheme(NetRequest request)
        {
            XElement themes = Load();
            themes.Elements().Where(t => (string)t.Element("Name") == request["THEME"]).Remove();
            themes.Save(StoreFile);
            return "";
        }
    }
}
