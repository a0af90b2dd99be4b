/*
 * Tests check that NCO3_Wrapper.Logon writes its arguments and the logon pad's settings into a
 * caller's RfcConfigParameters, keeping some preset keys and overwriting others. xUnit builds a
 * new class instance per test, so each test starts from a freshly configured pad. Each Logon call
 * runs inside a Dialogs scope whose handler closes each form it receives.
 */
using System;
using System.IO;
using SAP.LogonControlEx;
using SAP.Middleware.Connector;
using Xunit;

namespace LogonControlEx.Tests
{
    // NCO3_Wrapper.Logon merges the dialog's boxes and the logon pad's system into the parameters.
    public class ParameterMergingTests
    {
        private LogonControl_Wrapper pad = new LogonControl_Wrapper();

        public ParameterMergingTests()
        {
            // Points the store variable at a new, unique temp path so that tests do not share a
            // directory.
            Environment.SetEnvironmentVariable("BWSERVER_STORE", Path.Combine(Path.GetTempPath(), "bwserver-test-" + Guid.NewGuid()));
            pad.SetNewConnection();
            pad.System = "BWD";
            pad.ApplicationServer = "localhost";
        }

        [Fact]
        public void BoxesAndSystemAreMergedIntoThePresetParameters()
        {
            pad.TraceLevel = 2;
            pad.ABAPDebug = true;
            // Per the asserts below, USER and SYSNR keep these values, LANG is replaced by the
            // "JA" argument and SAPROUTER is cleared to an empty string.
            var p = new RfcConfigParameters { { "USER", "demo" }, { "LANG", "DE" }, { "SYSNR", "05" }, { "SAPROUTER", "/H/old/" } };
            using (new Dialogs(f => f.Close()))
            {
                Assert.NotNull(new NCO3_Wrapper().Logon("001", "DEMO", "welcome", "JA", ref pad, ref p, false));
            }
            Assert.Equal("demo", p["USER"]);
            Assert.Equal("welcome", p["PASSWD"]);
            Assert.Equal("05", p["SYSNR"]);
            Assert.Equal("JA", p["LANG"]);
            Assert.Equal("8000", p["CODEPAGE"]);
            Assert.Equal("", p["SAPROUTER"]);
            Assert.Equal("", p["GROUP"]);
            Assert.Equal("BWD", p["SYSID"]);
            Assert.Equal("true", p["ABAP_DEBUG"]);
            Assert.Equal("2", p["TRACE"]);
            // The pad has only an application server set, and no message-server host key is added.
            Assert.False(p.ContainsKey("MSHOST"));
            using (new Dialogs(f => f.Close()))
            {
                // Logon must still succeed when given parameters it has already merged.
                Assert.NotNull(new NCO3_Wrapper().Logon("001", "DEMO", "welcome", "JA", ref pad, ref p, false)); // the same parameters again
            }
        }

        [Theory]
        [InlineData(false, "1")]
        [InlineData(true, "0")]
        public void SncKeepsPresetValuesAndSendsThePasswordOnlyWithoutSingleSignOn(bool withNoSSO, string sso)
        {
            pad.SNC = true;
            pad.SNCName = "p:CN=OTHER";
            pad.SNCQuality = "9";
            pad.SNCWithNoSSO = withNoSSO;
            var p = new RfcConfigParameters { { "SNC_PARTNERNAME", "p:CN=BWD" } };
            using (new Dialogs(f => f.Close()))
            {
                RfcDestination destination = new NCO3_Wrapper().Logon("001", "DEMO", "welcome", "EN", ref pad, ref p, false);
                // With SNCWithNoSSO false, SNC_SSO is "1", no PASSWD is added and Logon returns
                // null; with true, SNC_SSO is "0", the password is sent and a destination is
                // returned.
                Assert.Equal(withNoSSO, destination != null);
            }
            // The preset partner name wins over pad.SNCName.
            Assert.Equal("p:CN=BWD", p["SNC_PARTNERNAME"]);
            Assert.Equal("1", p["SNC_MODE"]);
            Assert.Equal("9", p["SNC_QOP"]);
            Assert.Equal(sso, p["SNC_SSO"]);
            Assert.Equal(withNoSSO, p.ContainsKey("PASSWD"));
        }
    }
}
