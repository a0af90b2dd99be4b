// Stand-in for the logon pad control (the COM class B24944D6-1501-11CF-8981-0000E8A49FA0): its system
// list and its labels come from landscape.xml beside this assembly.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Linq;

namespace SAPLogonCtrl
{
    [ComVisible(true)]
    [Guid("B24944D6-1501-11CF-8981-0000E8A49FA0")]
    public class LogonPad : SAPLogonControl
    {
        public object NewConnection()
        {
            return new LogonPadConnection();
        }
    }

    public class LogonPadConnection : Connection
    {
        private readonly SortedDictionary<int, string> systemMessages = new SortedDictionary<int, string>();

        public string System { get; set; }
        public string GroupName { get; set; }
        public int TraceLevel { get; set; }
        public string SAPRouter { get; set; }
        public string MessageServer { get; set; }
        public int SystemNumber { get; set; }
        public string ApplicationServer { get; set; }
        public bool ABAPDebug { get; set; }
        public string SystemID { get; set; }
        public int AutoLogon { get; set; }
        public bool SNC { get; set; }
        public string SNCName { get; set; }
        public string SNCQuality { get; set; }
        public bool SNCWithNoSSO { get; set; }
        public string MSServPort { get; set; }

        public LogonPadConnection()
        {
            Select(new XElement("System"));
        }

        // Mode 1 (short dialog) takes the preset system when the list holds it; otherwise the list is
        // shown. Returns true when the user cancels.
        public bool ShowR3SystemDialog(int displayDialogMode, string strSystem = "", string strSystemID = "")
        {
            string preset = string.IsNullOrEmpty(strSystem) ? strSystemID : strSystem;
            List<XElement> systems = Landscape().Elements("System").ToList();
            XElement system = systems.FirstOrDefault(s => preset.Equals((string)s.Attribute("System"), StringComparison.OrdinalIgnoreCase)
                || preset.Equals((string)s.Attribute("SystemID"), StringComparison.OrdinalIgnoreCase));
            if (displayDialogMode != 1 || system == null)
            {
                using (var list = new Form { Name = "SystemList", Text = "Systems", StartPosition = FormStartPosition.CenterScreen })
                {
                    var box = new ListBox { Dock = DockStyle.Fill };
                    box.Items.AddRange(systems.Select(s => (string)s.Attribute("System")).ToArray());
                    box.SelectedIndex = Math.Max(0, systems.IndexOf(system));
                    var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
                    var cancel = new Button { Text = "Cancel", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
                    list.Controls.AddRange(new Control[] { box, ok, cancel });
                    list.AcceptButton = ok;
                    list.CancelButton = cancel;
                    if (list.ShowDialog() != DialogResult.OK || box.SelectedIndex < 0) return true;
                    system = systems[box.SelectedIndex];
                }
            }
            Select(system);
            return false;
        }

        // Sets every property from the system's attribute of that name, or to empty.
        private void Select(XElement system)
        {
            foreach (var property in typeof(LogonPadConnection).GetProperties())
            {
                string value = (string)system.Attribute(property.Name);
                property.SetValue(this, value != null ? Convert.ChangeType(value, property.PropertyType)
                    : property.PropertyType == typeof(string) ? "" : Activator.CreateInstance(property.PropertyType));
            }
        }

        // landscape.xml beside this assembly (also when a test runner runs a shadow copy).
        private static XElement Landscape()
        {
            return XElement.Load(Path.Combine(Path.GetDirectoryName(new Uri(typeof(LogonPad).Assembly.CodeBase).LocalPath), "landscape.xml"));
        }

        // null for an id the landscape has no label for.
        public string GetLogonLabelLocalizedText(short nLabelConstantText)
        {
            return Landscape().Elements("Label").Where(l => (int)l.Attribute("Id") == nLabelConstantText).Select(l => l.Value).FirstOrDefault();
        }

        public void SendSystemMessagesToLogOnControlDialog(int nCountOfSysMessages, string strSystemMsg = "")
        {
            systemMessages[nCountOfSysMessages] = strSystemMsg;
        }

        public void ShowSystemMessagesDialog(int nCountOfSysMessages)
        {
            MessageBox.Show(string.Join("\n\n", systemMessages.Values.Take(nCountOfSysMessages)), "System Messages");
        }
    }
}
