// Backend stand-in: the function modules of the logon dialog (password state and change, the front-end
// GUI, system messages).
using System;
using System.IO;
using SAP.Middleware.Connector;

namespace BwServer
{
    internal static class LogonFunctions
    {
        private static BackendUser User(RfcDestination destination, string name)
        {
            BackendUser user = BackendUser.Find(destination.Client, string.IsNullOrEmpty(name) ? destination.User : name);
            if (user == null) throw new RfcAbapException("USER_NOT_FOUND", "User " + name + " does not exist");
            return user;
        }

        [FunctionModule("SUSR_LOGIN_CHECK_RFC")]
        private static void LoginCheck(IRfcFunction function, RfcDestination destination)
        {
            if (User(destination, null).PasswordState == "initial")
            {
                throw new RfcAbapException("PASSWORD_INITIAL", "The password is initial and must be changed");
            }
        }

        [FunctionModule("SUSR_USER_PASSWORD_STATUS_GET")]
        private static void PasswordStatus(IRfcFunction function, RfcDestination destination)
        {
            function.SetValue("PWDSTATE", User(destination, function.GetString("USERNAME")).PasswordState == "initial" ? 1 : 0);
        }

        [FunctionModule("SUSR_USER_CHANGE_PASSWORD_RFC")]
        private static void ChangePassword(IRfcFunction function, RfcDestination destination)
        {
            BackendUser user = User(destination, function.GetString("BNAME"));
            string newPassword = function.GetString("NEW_PASSWORD");
            if (user.Password != function.GetString("PASSWORD"))
            {
                throw new RfcAbapException("PASSWORD_NOT_CORRECT", "The old password is not correct");
            }
            if (newPassword.Length == 0)
            {
                throw new RfcAbapException("NEW_PASSWORD_MISSING", "No new password given");
            }
            // The new password is checked only for being non-empty and different from the old one;
            // a real system also applies its password rules, such as minimum length and required
            // characters, and can reject the change for them.
            if (newPassword == user.Password)
            {
                throw new RfcAbapException("PASSWORD_NOT_ALLOWED", "The new password must differ from the old one");
            }
            user.ChangePassword(newPassword);
        }

        [FunctionModule("SYSTEM_ATTACH_GUI")]
        [FunctionModule("SYSTEM_INVISIBLE_GUI")]
        private static void Gui(IRfcFunction function, RfcDestination destination)
        {
            if (destination.UseSAPGui != "1" && destination.UseSAPGui != "2")
            {
                throw new RfcAbapException("NO_GUI", "The connection was opened without the front-end GUI");
            }
        }

        // Messages of data/messages.txt for the client and server (an empty column matches any).
        [FunctionModule("SM02_READ_MESSAGES")]
        private static void ReadMessages(IRfcFunction function, RfcDestination destination)
        {
            IRfcTable messages = function.GetTable("MESSAGES");
            foreach (string[] row in Backend.ReadTable(Path.Combine(Backend.DataFolder, "messages.txt")))
            {
                if ((row[0] == "" || row[0] == function.GetString("CLIENT")) &&
                    (row[1] == "" || row[1].Equals(function.GetString("SERVER"), StringComparison.OrdinalIgnoreCase)))
                {
                    messages.Append();
                    messages.SetValue("AUTHOR", row[2]);
                    messages.SetValue("EMTEXT", row[3]);
                }
            }
            function.SetValue("COUNT", messages.RowCount);
        }
    }
}
