using System;
using System.IO;
using System.Windows.Forms;
using SAP.LogonControlEx;
using SAP.Middleware.Connector;
using Xunit;

namespace LogonControlEx.Tests
{
    public class LogonTests
    {
        public LogonTests()
        {
            // xUnit builds a new instance for each test, so each test gets its own store folder,
            // named with a new GUID.
            Environment.SetEnvironmentVariable("BWSERVER_STORE", Path.Combine(Path.GetTempPath(), "bwserver-test-" + Guid.NewGuid()));
        }

        private static RfcConfigParameters Params(string user, string password)
        {
            return new RfcConfigParameters { { "ASHOST", "localhost" }, { "SYSNR", "00" }, { "CLIENT", "001" }, { "USER", user }, { "PASSWD", password }, { "LANG", "EN" } };
        }

        private static void Logon(Form form, string user, string password)
        {
            Dialogs.Set(form, "txtClient", "001");
            Dialogs.Set(form, "txtUser", user);
            Dialogs.Set(form, "txtPassword", password);
            form.AcceptButton.PerformClick();
        }

        [Fact]
        public void SilentLogonWithGoodCredentials()
        {
            var p = Params("demo", "welcome");
            // Any dialog is closed at once, so an empty Seen proves the silent logon showed none.
            using (var dialogs = new Dialogs(f => f.Close()))
            {
                RfcDestination destination = new LogonControlExImpl().Logon(0, ref p, true);
                // The user was given as "demo", but the destination is expected to report it in
                // upper case.
                Assert.Equal("DEMO", destination.User);
                Assert.Empty(dialogs.Seen);
            }
        }

        [Fact]
        public void SilentLogonWithWrongPasswordShowsTheError()
        {
            var p = Params("DEMO", "wrong");
            using (var dialogs = new Dialogs(f => f.Close()))
            {
                // A wrong password is expected to give null rather than an exception, with the
                // error still shown as a dialog; Texts also reads a message box's own text field,
                // so the message can be matched.
                Assert.Null(new LogonControlExImpl().Logon(0, ref p, true));
                Assert.Contains(dialogs.Seen, s => s.StartsWith("ErrorMessageDialog") && s.Contains("password is incorrect"));
            }
        }

        [Fact]
        public void InteractiveLogonWithTheSystemListAndTypedCredentials()
        {
            // With no parameters the system list comes first, so exactly two dialogs are expected:
            // accepting the list's default choice, which should be system BWD, and then the
            // credentials.
            var p = new RfcConfigParameters();
            // trace variables that are not numbers trace nothing
            Environment.SetEnvironmentVariable("WDTLOG_TRACE", "on");
            Environment.SetEnvironmentVariable("RFC_TRACE", "on");
            try
            {
                using (var dialogs = new Dialogs(f =>
                {
                    if (f.Name == "SystemList") f.AcceptButton.PerformClick();
                    if (f.Name == "LogonCredentialDlg") Logon(f, "DEMO", "welcome");
                }))
                {
                    RfcDestination destination = new LogonControlExImpl().Logon(0, ref p, false);
                    Assert.Equal("DEMO", destination.User);
                    Assert.Equal("BWD", destination.SystemID);
                    Assert.Equal(2, dialogs.Seen.Count);
                }
            }
            finally
            {
                // Environment variables are process-wide, so they are cleared even when an
                // assertion fails; the assembly attribute keeps other tests from running
                // meanwhile.
                Environment.SetEnvironmentVariable("WDTLOG_TRACE", null);
                Environment.SetEnvironmentVariable("RFC_TRACE", null);
            }
        }

        [Fact]
        public void InitialPasswordIsChanged()
        {
            // An "initial" password should bring up PasswordDlg; the second, silent logon with
            // secret1 checks that the change was stored.
            var p = new RfcConfigParameters { { "SYSID", "BWD" } };
            using (var dialogs = new Dialogs(f =>
            {
                if (f.Name == "LogonCredentialDlg") Logon(f, "NEWUSER", "initial");
                if (f.Name == "PasswordDlg")
                {
                    Dialogs.Set(f, "txtNewPassword", "secret1");
                    Dialogs.Set(f, "txtRepeatPassword", "secret1");
                    f.AcceptButton.PerformClick();
                }
            }))
            {
                Assert.NotNull(new LogonControlExImpl().Logon(0, ref p, false));
                Assert.Contains(dialogs.Seen, s => s.StartsWith("PasswordDlg"));
                var changed = Params("NEWUSER", "secret1");
                Assert.NotNull(new LogonControlExImpl().Logon(0, ref changed, true));
            }
        }

        [Fact]
        public void SystemMessagesAreShown()
        {
            var logon = new LogonControlExImpl();
            var p = Params("DEMO", "welcome");
            logon.SetNewConnection();
            logon.Logon(0, ref p, true);
            // Dialogs starts only after the logon, so Seen holds only what SystemMessages shows.
            using (var dialogs = new Dialogs(f => f.Close()))
            {
                logon.SystemMessages();
                Assert.Contains(dialogs.Seen, s => s.Contains("maintenance on Saturday") && s.Contains("Sales Reporting"));
            }
        }
    }
}
