/*
 * Exposes logon, new-connection and system-message operations by forwarding each call to one
 * shared LogonCredentialDlg, and wraps the COM logon control so managed code can drive it. The
 * wrapper creates the COM control lazily and asks it for one connection. It then forwards each
 * property to that connection; while no connection exists, reads return false, empty or zero and
 * writes are dropped. NewConnection or SetNewConnection must therefore run before values set on
 * the wrapper take effect, and the system-message and localized-text calls need a live connection
 * outright. Other helpers read and write per-system logon defaults under the current user's
 * registry hive, and DisplayR3SystemList shows the COM system selection dialog and reports its
 * result.
 */
using System;
using System.Runtime.InteropServices;       // for Marchal
using Microsoft.Win32;
using Microsoft.CSharp.RuntimeBinder;

namespace SAP.LogonControlEx
{
    public class LogonControlExImpl : SAP.LogonControlEx.ILogonControl
    {
        /// <summary>
        /// Created together with this object and shared by all three members, so whatever state the
        /// dialog keeps carries over from one call to the next.
        /// </summary>
        private LogonCredentialDlg logonDlg = new LogonCredentialDlg();

        public bool SetNewConnection()
        {
            return logonDlg.CreateNewLogonConnection();
        }

        public SAP.Middleware.Connector.RfcDestination Logon
                (long hWnd, ref SAP.Middleware.Connector.RfcConfigParameters rfcConfigParam,
                bool isSilent)
        {
            // The caller's parameter reference is passed on by ref, so any object the dialog
            // assigns to it reaches the caller.
            return logonDlg.Logon(hWnd, ref rfcConfigParam, isSilent);
        }

        public void SystemMessages()
        {
            logonDlg.SystemMessages();
        }
    }

    // This is a Wrapper for the COM Logon Control , it wrappes SAPLogonCtrl in order to solve
    // .NET Framework compatibility issues.

    class LogonControl_Wrapper
    {
        /// <summary>
        /// Set at most once, by CreateCOMLogonControlInstance.
        /// </summary>
        private SAPLogonCtrl.SAPLogonControl comLogonCtrl = null;
        /// <summary>
        /// Stays null until SetNewConnection runs; every property below checks it.
        /// </summary>
        private SAPLogonCtrl.Connection comConnection = null;

        /// <summary>
        /// Per-system subkeys sit under this path in the current user's hive, and the value names
        /// below are read and written inside them.
        /// </summary>
        private const string WDTL_REG_LOGON_HKEY = "Software\\SAP\\SAPLogon\\Systems";
        private const string WDTL_REG_LOGON_DEFAULT_HKEY = "Software\\SAP\\SAPLogon\\Default";
        private const string WDTL_REG_LOGON_CLIENT = "Client";
        private const string WDTL_REG_LOGON_LANGUAGE = "Language";
        private const string WDTL_REG_LOGON_USER = "User";
        private const string WDTL_REG_LOGON_UNICODE = "IsUnicode";

        /// <summary>
        /// Returns true only when it creates the control on this call, and false on any later call;
        /// SetNewConnection depends on this to request a connection just once per wrapper.
        /// </summary>
        public bool CreateCOMLogonControlInstance()
        {
            if (null == this.comLogonCtrl)
            {
                // Looks up the COM type by its class id instead of a typed interop constructor,
                // and activates it through Activator.
                // Where COM is not to be had, the class carrying the CLSID in the interop assembly is used.
                Guid clsid = new Guid("B24944D6-1501-11CF-8981-0000E8A49FA0");
                System.Type logCtrlType;
                // If lookup by CLSID is not supported, the interop assembly is searched for a
                // class whose GUID matches. When none matches, Array.Find yields null and
                // Activator.CreateInstance throws ArgumentNullException.
                try { logCtrlType = Marshal.GetTypeFromCLSID(clsid); }
                catch (PlatformNotSupportedException) { logCtrlType = Array.Find(typeof(SAPLogonCtrl.SAPLogonControl).Assembly.GetTypes(), t => t.IsClass && t.GUID == clsid); }

                this.comLogonCtrl = (SAPLogonCtrl.SAPLogonControl)Activator.CreateInstance(logCtrlType);
                TraceLog.Instance.WriteLog("New Logon Contorl instance created");
                return true;
            }

            return false;
        }

        /// <summary>
        /// An existing connection is reused; SetNewConnection is called only when no connection is
        /// held.
        /// </summary>
        public bool NewConnection()
        {
            if (null == this.comConnection)
            {
                SetNewConnection();

                return true;
            }
            else if (null != this.comConnection)
            {
                return true;
            }

            return false;
        }

        public bool SetNewConnection()
        {
            if (CreateCOMLogonControlInstance())
            {
                // The COM call returns an untyped object, which is cast here to the Connection
                // interface; any other type throws InvalidCastException.
                this.comConnection = (SAPLogonCtrl.Connection)this.comLogonCtrl.NewConnection();

                TraceLog.Instance.WriteLog("Logon Control new connection is opened");

                return true;
            }

            return false;

        }

        // read default values from Registry
        public bool GetDefaultValuesFromRegistry(ref string strSystem,
                                                ref string strClient,
                                                ref string strUser,
                                                ref string strLanguage,
                                                ref string strUnicode)
        {
            bool rtn = true;

            RegistryKey key;
            // Opens the subkey named by strSystem; strSystem is only read, even though it is
            // passed by ref.
            String sRegKey = WDTL_REG_LOGON_HKEY + "\\" + strSystem;

            key = Registry.CurrentUser.OpenSubKey(sRegKey);

            // A missing key returns false and leaves all the ref arguments unchanged.
            if (null == key)
            {
                rtn = false;
            }
            else
            {
                try
                {
                    // A missing value yields null. A value stored as a non-string kind makes the
                    // cast throw InvalidCastException, and the finally block still closes the key
                    // before the exception leaves.
                    strClient = (String)key.GetValue(WDTL_REG_LOGON_CLIENT);
                    strLanguage = (string)key.GetValue(WDTL_REG_LOGON_LANGUAGE);
                    strUser = (String)key.GetValue(WDTL_REG_LOGON_USER);
                    strUnicode = (String)key.GetValue(WDTL_REG_LOGON_UNICODE);
                }
                finally
                {
                    key.Close();
                }
                rtn = true;
            }
            return rtn;
        }

        public bool SetDefaultFromRegistry(ref string strSystem,
                                        ref string strClient,
                                        ref string strUser,
                                        ref string strLanguage,
                                        ref string strUnicode)
        {
            RegistryKey key;
            string sRegKey = WDTL_REG_LOGON_HKEY;

            sRegKey += "\\" + strSystem;

            // The key is opened for writing; if it is absent, the subkey and any missing parent
            // keys are created.
            key = Registry.CurrentUser.OpenSubKey(sRegKey, true);

            if (null == key)
            {
                key = Registry.CurrentUser.CreateSubKey(sRegKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
                if (null == key)
                {
                    return false;
                }
            }

            try
            {
                // A null argument makes SetValue throw ArgumentNullException, which the catch
                // turns into a false result.
                key.SetValue(WDTL_REG_LOGON_CLIENT, strClient, RegistryValueKind.String);
                key.SetValue(WDTL_REG_LOGON_USER, strUser, RegistryValueKind.String);
                key.SetValue(WDTL_REG_LOGON_LANGUAGE, strLanguage, RegistryValueKind.String);

                return true;
            }
            catch (System.Exception)
            {
                key.Close();
                return false;
            }
            finally
            {
                key.Close();
            }
        }

        public bool DisplayR3SystemList(long hWnd, ref SAP.Middleware.Connector.RfcConfigParameters rfcConfigParam,
                                        bool isSilent, int displayDialogMode, string strSystemID = "")
        {
            // Stays false in silent mode, on any exception, and when the dialog call itself
            // returns false.
            bool rtn = false;

            try
            {
                if (NewConnection())
                {
                    TraceLog.Instance.WriteLog("Logon: Show R3 Dialog");

                    // Silent mode skips the dialog but still creates the connection through
                    // NewConnection.
                    if (!isSilent)
                        rtn = this.comConnection.ShowR3SystemDialog(displayDialogMode,
                                                             strSystemID,"");
                }
            }
            catch (System.Exception Ex)
            {
                // The exception is shown in a blocking error dialog before the method returns, so
                // the caller sees only false.
                ErrorMessageDialog.DisplayError(Ex);

                return rtn;
            }

            return rtn;
        }
     
        // should be called before LogonSucceded, otherwise,
        // System message can not be sent to system message dialog properly
        public void SendSystemMessagesToLogOnControlDialog(int nCount, string SysMsg)
        {
            // Unlike the properties, this has no null check: without a connection it throws
            // NullReferenceException.
            this.comConnection.SendSystemMessagesToLogOnControlDialog(nCount,SysMsg);
        }

        public void ShowSystemMessagesDialog(int nCount)
        {
            this.comConnection.ShowSystemMessagesDialog(nCount);
        }

        /// <summary>
        /// Has the same precondition as the calls above: it needs a connection from NewConnection
        /// or SetNewConnection.
        /// </summary>
        public string GetLocalizedText(Int16 id)
        {
             return  comConnection.GetLogonLabelLocalizedText( id);
        }
  
        /// <summary>
        /// Each property below follows one pattern. The getter returns the connection's value, or
        /// false, an empty string or zero when there is no connection. The setter writes through
        /// only when a connection exists, so a value set too early is lost without notice.
        /// </summary>
        public bool SNC
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.SNC;
                }

                return false;
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.SNC = value;
                }
            }
        }

        public bool SNCWithNoSSO
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.SNCWithNoSSO;
                }

                return false;
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.SNCWithNoSSO = value;
                }
            }
        }

        /// <summary>
        /// GetSystemID and SetSystemID forward SystemID under the same null rule; it is a separate
        /// COM property from System below.
        /// </summary>
        public string GetSystemID()
        {
            if (null != this.comConnection)
            {
                return this.comConnection.SystemID;
            }

            return "";
        }

        public void SetSystemID(string strValue)
        {
            if (null != this.comConnection)
            {
                this.comConnection.SystemID = strValue;
            }
        }

        public string System
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.System;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.System = value;
                }
            }
        }

        public string SAPRouter
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.SAPRouter;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.SAPRouter = value;
                }
            }
        }

        /// <summary>
        /// Maps to the connection's MSServPort property.
        /// </summary>
        public string MS_ServPort
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.MSServPort;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.MSServPort = value;
                }
            }
        }

        public string GroupName
        {

            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.GroupName;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.GroupName = value;
                }
            }
        }

        public string MessageServer
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.MessageServer;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.MessageServer = value;
                }
            }
        }

        public string ApplicationServer
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.ApplicationServer;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.ApplicationServer = value;
                }
            }
        }

        /// <summary>
        /// Reads 0 when there is no connection, which cannot be told apart from a real system
        /// number 0.
        /// </summary>
        public int SystemNumber
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.SystemNumber;
                }

                return 0;
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.SystemNumber = value;
                }
            }
        }

        public string SNCName
        {
            get
            {

                if (null != this.comConnection)
                {
                    return comConnection.SNCName;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.SNCName = value;
                }
            }
        }

        public string SNCQuality
        {
            get
            {

                if (null != this.comConnection)
                {
                    return comConnection.SNCQuality;
                }

                return "";
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.SNCQuality = value;
                }
            }
        }

        public bool ABAPDebug
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.ABAPDebug;
                }

                return false;
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.ABAPDebug = value;
                }
            }
        }

        public int TraceLevel
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.TraceLevel;
                }

                return 0;
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.TraceLevel = value;
                }
            }
        }

        /// <summary>
        /// An integer on the connection that is read and written unchanged; 0 is returned when
        /// there is no connection.
        /// </summary>
        public int AutoLogon
        {
            get
            {
                if (null != this.comConnection)
                {
                    return comConnection.AutoLogon;
                }

                return 0;
            }
            set
            {
                if (null != this.comConnection)
                {
                    comConnection.AutoLogon = value;
                }
            }
        }
    }
}
