// Backend stand-in: the users (data/users.txt), the passwords they changed (passwords.txt in the store) and
// the logon tickets it trusts (data/tickets.txt).
using System;
using System.IO;
using System.Linq;
using SAP.Middleware.Connector;

namespace BwServer
{
    public class BackendUser
    {
        public string Client { get; private set; }
        public string Name { get; private set; }
        public string Password { get; private set; }
        public string Language { get; private set; }
        // initial: the password must be changed before work; productive: it need not.
        public string PasswordState { get; private set; }

        private static string StoreFile
        {
            get { return Path.Combine(Backend.StoreFolder, "passwords.txt"); }
        }

        public static BackendUser Find(string client, string name)
        {
            string[] row = Backend.ReadTable(Path.Combine(Backend.DataFolder, "users.txt"))
                .FirstOrDefault(r => r[0] == client && r[1].Equals(name, StringComparison.OrdinalIgnoreCase));
            if (row == null) return null;
            var user = new BackendUser { Client = row[0], Name = row[1], Password = row[2], PasswordState = row[3], Language = row[4] };
            string[] changed = Backend.ReadTable(StoreFile).LastOrDefault(r => r[0] == user.Client && r[1] == user.Name);
            if (changed != null)
            {
                user.Password = changed[2];
                user.PasswordState = "productive";
            }
            return user;
        }

        public static BackendUser Check(string client, string name, string password)
        {
            if (!Backend.ReadTable(Path.Combine(Backend.DataFolder, "users.txt")).Any(r => r[0] == client))
            {
                throw new RfcLogonException("Client " + client + " is not available in this system");
            }
            BackendUser user = Find(client, name);
            // A wrong password only raises the exception here and is not counted, so repeated
            // failures never lock the user; a real system locks a user after a number of failed
            // logons set in its profile.
            if (user == null || user.Password != password)
            {
                throw new RfcLogonException("Name or password is incorrect (repeat logon)");
            }
            return user;
        }

        // A logon ticket stands for its client and user: the tickets this backend trusts are in data/tickets.txt.
        public static BackendUser FromTicket(string ticket)
        {
            string[] row = Backend.ReadTable(Path.Combine(Backend.DataFolder, "tickets.txt")).FirstOrDefault(r => r[0] == ticket);
            BackendUser user = row == null ? null : Find(row[1], row[2]);
            if (user == null)
            {
                throw new RfcLogonException("The logon ticket is not valid");
            }
            return user;
        }

        public void ChangePassword(string newPassword)
        {
            File.AppendAllText(StoreFile, Client + "\t" + Name + "\t" + newPassword + Environment.NewLine);
            Password = newPassword;
            PasswordState = "productive";
        }
    }
}
