/*
 * Runs the credential step of an SAP logon. Logon either verifies a silent logon straight from the
 * passed parameters, or loops, showing this form until it has a destination or the user cancels.
 * On each pass it copies the caller's RfcConfigParameters into rfcConfigParams and picks a
 * DIALOGMODE. It then lets logonWrapObj show the system list, or fills system data from the
 * registry when the proxy process and its values exist, prefills the fields and shows the form.
 * The button handlers only set DialogResult and the shared fields systemDialogDisplay,
 * bCancelLogonCredentialPressed and passwordDlgResult, which Logon reads after ShowDialog returns
 * to decide whether to loop, return null or connect through nco3WrapObj. The password helpers then
 * call remote function modules over rfcDestination, and the static aTimer closes the form with OK
 * for auto logon.
 */
using System;
using System.Threading;
using System.Text;
using System.Windows.Forms;
using System.Collections;
using System.Diagnostics;

using SAP.Middleware.Connector;

using System.Collections.Generic;

namespace SAP.LogonControlEx
{
    internal partial class LogonCredentialDlg : System.Windows.Forms.Form
    {
        /// <summary>
        /// Working copy of the connection parameters. Logon clears and refills it from the caller's
        /// object on every pass, VerifyLogon and butPassword_Click hand it by ref to
        /// nco3WrapObj.Logon, and both ChangePassword overloads read the User entry from it.
        /// </summary>
        private RfcConfigParameters rfcConfigParams;
        /// <summary>
        /// Last destination obtained. It is set by VerifyLogon and the silent path, and set to null
        /// on cancel or on failed password handling; Logon returns it and SystemMessages calls
        /// through it.
        /// </summary>
        private RfcDestination rfcDestination;
        /// 
        /// flag of system tab dialog display
        /// 
        private bool systemDialogDisplay;

        /// 
        /// flag of cancel button pressed
        /// 
        private bool bCancelLogonCredentialPressed;
        /// 
        /// Reference LogonControl Wrapper
        /// 
        private LogonControl_Wrapper logonWrapObj;
        /// 
        /// Reference to NCO3 Wrapper
        /// 
        private NCO3_Wrapper nco3WrapObj;

        /// 
        /// Dialog result for change password dialog
        /// 
        private DialogResult passwordDlgResult = DialogResult.OK;

       /// <summary>
       /// The selected mode is cast to int and passed to DisplayR3SystemList. Values run from 0 in
       /// declaration order, so reordering members changes what the wrapper receives. Logon picks
       /// SHORTDIALOG when the caller supplies a system ID, FORCEFULLDIALOG after the System
       /// button, and otherwise asks GetDisplayDialogMode.
       /// </summary>
       private enum DIALOGMODE
        {
            NODIALOG = 0,               // silentlogon
            SHORTDIALOG,                // shortlogondlg
            FULLDIALOG,                 // fulldlg with SSO
            RESETCONFIGPARAMS,          // fulldlg without SSO (system button)
            FORCEFULLDIALOG,            // fulldlg with SSO (user entered SID)
        }

        /// 
        /// Message list
        /// 
        private ArrayList strMessageTextList;
        /// 
        /// Dialog result
        /// 
        public DialogResult dlgRet = DialogResult.OK;

        #region issue in the Active Account Window
        /// 
        /// Timer
        /// 
        private static System.Timers.Timer aTimer;
        /// 
        /// Auto Logon seconds to be displayed
        /// 
        private int nAutoLogon = 5;
        #endregion

        #region token for registry function
        //RegistryData tokens
        private const string WDTL_REG_BWRFC_LOGON = @"Software\SAP\SAPLogon\Clipboard";
        /// <summary>
        /// Subkey under the clipboard key that holds the ApplicationServerTS and GRTDataTS values.
        /// ClearProxyForNIBWConnection deletes those values, and IsProxyProcessRunning treats a
        /// missing subkey as no proxy.
        /// </summary>
        private const string WDTL_REG_BWCONNECT = "BWConnect";
        private const string WDTL_REG_APPLICATIONSERVERTS = "ApplicationServerTS";
        /// <summary>
        /// The System, SystemNumber, ApplicationServer and GRTData value names are read by
        /// GetRegValueForProxy and deleted by ClearProxyForNIBWConnection. System also serves as
        /// the marker that IsProxyProcessRunning checks first.
        /// </summary>
        private const string WDTL_REG_SYSTEM = "System";
        private const string WDTL_REG_SYSTEMNUMBER = "SystemNumber";
        private const string WDTL_REG_APPLICATIONSERVER = "ApplicationServer";
        private const string WDTL_REG_GRT_DATA = "GRTData";
        private const string WDTL_REG_GRT_DATATS = "GRTDataTS";
        /// <summary>
        /// Written as the GatewayHost parameter in the proxy branch of Logon.
        /// </summary>
        private const string WDTL_BWCONNECT_LOCALHOST = "localhost";
        #endregion

        /// <summary>
        /// Stores the reference itself, not a copy, so the object passed here becomes the one that
        /// Logon clears and refills on its next pass.
        /// </summary>
        private void SetRfcConfigParam(ref RfcConfigParameters rfcParam)
        {
            this.rfcConfigParams = rfcParam;
        }

        #region getting message for display
        /// 
        /// Get Message from RFC SM02_READ_MESSAGES
        /// 
        public void SystemMessages()
        {
            // Without a prior logon there is no destination, and the method returns without
            // showing anything.
            if ((this.rfcDestination) != null)
            {
                try
                {
                    // Fetches the function metadata from the destination's repository and creates
                    // a call object. The client and application server of the current destination
                    // are passed as the CLIENT and SERVER inputs.
                    IRfcFunction read_Messages = this.rfcDestination.Repository.GetFunctionMetadata("SM02_READ_MESSAGES").CreateFunction();
                    if (read_Messages != null)
                    {
                        TraceLog.Instance.WriteLog("SystemMessages: CreateFunction metadata is successful \r\n");
                        read_Messages.SetValue("CLIENT", this.rfcDestination.Client);
                        read_Messages.SetValue("SERVER", this.rfcDestination.AppServerHost);
                        read_Messages.Invoke(this.rfcDestination);
                        int count = (int)read_Messages.GetValue("COUNT");
                        IRfcTable rfc_Table = read_Messages.GetTable("MESSAGES");
                        ArrayList messageTable = null;
                        // The list is created only when the MESSAGES table has rows; with zero
                        // rows the loop below does not run, so no Add reaches a null list.
                        if (rfc_Table.RowCount > 0)
                        {
                            messageTable = new ArrayList(rfc_Table.RowCount);
                        }

                        // Carries the last non-empty AUTHOR forward. A row without its own author
                        // is then sent to the logon control with the previous row's author, while
                        // the message box shows only its text.
                        string author = null;
                        for (int i = 0; i < rfc_Table.RowCount; i++)
                        {
                            var strtext = rfc_Table[i].GetString("EMTEXT");
                            var strauthor = rfc_Table[i].GetString("AUTHOR");
                            if (!string.IsNullOrEmpty(strauthor))
                            {
                                author = strauthor;
                            }

                            // The following snippet is to check if the message has been displayed already
                            // if displayed, then don't display the same message again.
                            // Applies to only the first time.
                            if (i == 0)
                            {
                                bool bMessageInList = false;
                                // Only row 0 is compared with the texts already in
                                // strMessageTextList. A match skips just that first row; the later
                                // rows are always processed.
                                for (int j = 0; j < strMessageTextList.Count; j++)
                                {
                                    if ((strMessageTextList[j].ToString().CompareTo(strtext)) == 0)
                                    {
                                        bMessageInList = true;
                                        break; // from for loop
                                    }// if they are same, ie first message from SM02 has been found, move onto the next message
                                } // message from list
                                if (bMessageInList)
                                {
                                    continue;
                                }
                            }

                            // Rows with an author are formatted as Author and Text lines for the
                            // message box. The same pair, with the row index, goes to the logon
                            // control through logonWrapObj.
                            if (!string.IsNullOrEmpty(strauthor))
                            {
                                messageTable.Add(string.Format("\n\nAuthor\t{0}\nText\t{1}\r", strauthor, strtext));
                                messageTable.Add(string.Format("Author\t{0}\nText\t{1}\r", strauthor, strtext));
                                logonWrapObj.SendSystemMessagesToLogOnControlDialog(i, string.Format("Author\t{0}\nText\t{1}", strauthor, strtext));
                            }
                            else
                            {
                                // Rows without their own author appear in the box with only a tab
                                // and the text.
                                messageTable.Add(string.Format("\t{0}", strtext));
                                logonWrapObj.SendSystemMessagesToLogOnControlDialog(i, string.Format("Author\t{0}\nText\t{1}", author, strtext));
                            }
                        }
                        author = null;
                        // All collected entries are joined with newlines and shown in one
                        // information box, so several messages produce a single prompt.
                        if (messageTable != null && messageTable.Count > 0)
                        {
                            MessageBox.Show(string.Join("\n", messageTable.ToArray()),
                                                    "Logon Control", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                    }
                    else
                    {
                        TraceLog.Instance.WriteLog("Error - SystemMessages: CreateFunction metadata is NOT successful \r\n");
                    }
                }
                catch (Exception rfcEx)
                {
                    // The auto-logon timer is only armed in SNC mode without SNCWithNoSSO and with
                    // AutoLogon above zero (see Logon). Disabling it here keeps its Elapsed event
                    // from closing the form with OK while the error box is open. The same guard
                    // recurs before every error display in this class.
                    if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                    {
                        aTimer.Enabled = false;
                    }
                    ErrorMessageDialog.DisplayError(rfcEx);
                }
            }
        }
        #endregion

        #region Change Password - for both SSO and No SSO
        /// 
        /// Change Password
        /// 
        /// 
        /// 
        /// 
        private int ChangePassword(ref RfcDestination rfcDestination, string password)
        {
            // Returns 1 when the change succeeded or is not needed, 0 when it failed, and 2 when
            // the user cancelled. In SNC mode the dialog is skipped when the status check says no
            // change is needed. IsPasswordChangeRequiredForSSO also returns false after any error,
            // so an error there also yields 1.
            if (logonWrapObj.SNC && (!IsPasswordChangeRequiredForSSO(rfcDestination)))
            {
                return 1;
            }
            // OK and Cancel both return from inside the loop; only other dialog results repeat it,
            // each time with a new PasswordDlg.
            bool operationDone = true;
            while (operationDone)
            {
                // The given password is handed to the dialog; butPassword_Click passes the
                // Password parameter or an empty string.
                PasswordDlg passwordDlg = new PasswordDlg(password);

                Dictionary<short, string> localizedTextDict = new Dictionary<short, string>();
                // Localized labels are applied only when SetLocalizedTextForPasswordDialog filled
                // the dictionary. An empty dictionary leaves the dialog's own texts.
                SetLocalizedTextForPasswordDialog(ref localizedTextDict);
                if (localizedTextDict.Count > 0)
                {
                    passwordDlg.UpdateLocalizedText(localizedTextDict[(short)TEXT_IDS.WDTL_LABEL_PASSWORD], localizedTextDict[(short)TEXT_IDS.WDTL_LABEL_NEWPASSWORD],
                        localizedTextDict[(short)TEXT_IDS.WDTL_LABEL_REPEATPASSWORD], localizedTextDict[(short)TEXT_IDS.WDTL_OK_BUTTON], localizedTextDict[(short)TEXT_IDS.WDTL_CANCEL_BUTTON]);
                    localizedTextDict.Clear();
                }
                DialogResult result = passwordDlg.ShowDialog();
                // Stored in the field so that butPassword_Click and Logon can later tell whether
                // the user cancelled the password dialog.
                passwordDlgResult = result;
                if (result == DialogResult.OK)
                {
                    try
                    {
                        // The old and new passwords come from the dialog. BNAME is set only when
                        // the working parameters carry a User entry.
                        IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SUSR_USER_CHANGE_PASSWORD_RFC").CreateFunction();
                        if (rfcChangePassword != null)
                        {
                            rfcChangePassword.SetValue("PASSWORD", passwordDlg.GetOldPassword());
                            rfcChangePassword.SetValue("NEW_PASSWORD", passwordDlg.GetNewPassword());
                            if (rfcConfigParams.ContainsKey(RfcConfigParameters.User))
                            {
                                string userName = rfcConfigParams[RfcConfigParameters.User];
                                rfcChangePassword.SetValue("BNAME", userName);
                            }
                            rfcChangePassword.Invoke(rfcDestination);
                            return 1;
                        }
                    }
                    catch (Exception rfcEx)
                    {
                        if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                        {
                            aTimer.Enabled = false;
                        }
                        // The parameter is by ref, so this clears the caller's variable; from
                        // butPassword_Click that is the rfcDestination field itself.
                        rfcDestination = null;
                        ErrorMessageDialog.DisplayError(rfcEx);
                    }
                    // Also reached when CreateFunction returned null without an exception.
                    // butPassword_Click treats 0 as a reason to log on again and retry the change.
                    return 0;
                }
                else if (result == DialogResult.Cancel)
                { // To change password
                    // Cancelling drops the destination, and 2 tells butPassword_Click to mark
                    // passwordDlgResult as Cancel.
                    rfcDestination = null;
                    return 2;
                }
            }
            rfcDestination = null;
            return 0;
        }

        /// 
        /// Change Password 
        /// 
        /// 
        /// 
        private bool ChangePassword(ref RfcDestination rfcDestination)
        {
            // Same flow as the int overload but without a preset password. It returns true when
            // the change succeeded or is not needed, and false otherwise, after clearing the
            // caller's destination.
            if (logonWrapObj.SNC && (!IsPasswordChangeRequiredForSSO(rfcDestination)))
            {
                return true;
            }

            bool operationDone = true;
            while (operationDone)
            {
                PasswordDlg passwordDlg = new PasswordDlg();
                Dictionary<short, string> localizedTextDict = new Dictionary<short, string>();
                SetLocalizedTextForPasswordDialog(ref localizedTextDict);
                if (localizedTextDict.Count > 0)
                {
                    passwordDlg.UpdateLocalizedText(localizedTextDict[(short)TEXT_IDS.WDTL_LABEL_PASSWORD], localizedTextDict[(short)TEXT_IDS.WDTL_LABEL_NEWPASSWORD],
                        localizedTextDict[(short)TEXT_IDS.WDTL_LABEL_REPEATPASSWORD], localizedTextDict[(short)TEXT_IDS.WDTL_OK_BUTTON], localizedTextDict[(short)TEXT_IDS.WDTL_CANCEL_BUTTON]);
                    localizedTextDict.Clear();
                }

                // Any result other than OK, including Cancel, shows the dialog again; only OK
                // leaves the loop, by a return.
                if (passwordDlg.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SUSR_USER_CHANGE_PASSWORD_RFC").CreateFunction();
                        if (rfcChangePassword != null)
                        {
                            rfcChangePassword.SetValue("PASSWORD", passwordDlg.GetOldPassword());
                            rfcChangePassword.SetValue("NEW_PASSWORD", passwordDlg.GetNewPassword());
                            if (rfcConfigParams.ContainsKey(RfcConfigParameters.User))
                            {
                                string userName = rfcConfigParams[RfcConfigParameters.User];
                                rfcChangePassword.SetValue("BNAME", userName);
                            }
                            rfcChangePassword.Invoke(rfcDestination);
                            return true;
                        }
                    }
                    catch (Exception rfcEx)
                    {
                        if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                        {
                            aTimer.Enabled = false;
                        }
                        ErrorMessageDialog.DisplayError(rfcEx);
                    }
                    // Reached after an exception or when CreateFunction gave null; the caller's
                    // destination is cleared before returning false.
                    rfcDestination = null;
                    return false;
                }
            }
            rfcDestination = null;
            return false;
        }

        /// <summary>
        /// Sends only PASSWORD, with no new password or user name, and returns true once the call
        /// completes. On any failure the caller's destination is cleared and false is returned.
        /// exceptionMessageKey receives the exception message only for invalid-parameter and ABAP
        /// exceptions.
        /// </summary>
        private bool RfcUserChangePasswordRfc(ref RfcDestination rfcDestination, string password, ref string exceptionMessageKey)
        {
            try
            {
                IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SUSR_USER_CHANGE_PASSWORD_RFC").CreateFunction();
                if (rfcChangePassword != null)
                {
                    rfcChangePassword.SetValue("PASSWORD", password);
                    rfcChangePassword.Invoke(rfcDestination);
                    return true;
                }
                // Reached when CreateFunction gave null; this path fails without showing an error.
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                rfcDestination = null;
                return false;
            }
            catch (RfcInvalidParameterException rfcEx)
            {
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                // Handed back to the caller through the ref parameter. CheckForInitialPassword
                // passes a local that it does not read afterwards.
                exceptionMessageKey = rfcEx.Message;
                ErrorMessageDialog.DisplayError(rfcEx);
            }
            catch (RfcAbapBaseException rfcEx)
            {
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                exceptionMessageKey = rfcEx.Message;
                ErrorMessageDialog.DisplayError(rfcEx);
            }
            catch (Exception rfcEx)
            {
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                ErrorMessageDialog.DisplayError(rfcEx);
            }

            rfcDestination = null;
            return false;
        }
        #endregion

        #region localised text in the dialog
        ///
        /// Setting localized for Label , Group , Radio button text in the dialog
        /// 
        private void SetLocalizedTextForLogonDialog()
        {
            // Requests the localized text for each of the ten IDs from logonWrapObj and writes
            // them to the labels, group box, buttons and form title. Any exception, such as a
            // missing key, is swallowed and leaves the designer texts in place.
            try
            {
                ArrayList logonDialogTextIds = new ArrayList();
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_LABEL_CLIENT);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_LABEL_USER);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_LABEL_PASSWORD);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_LABEL_LANGUAGE);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_GROUPTITLE_USERDATA);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_OK_BUTTON);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_CANCEL_BUTTON);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_PASSWORD_BUTTON);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_SYSTEM_BUTTON);
                logonDialogTextIds.Add((short)TEXT_IDS.WDTL_USER_DIALOG_TITLE);

                Dictionary<short, string> dictLocalizedTextList = new Dictionary<short, string>();
                string text;
                foreach (short textid in logonDialogTextIds)
                {
                    text = logonWrapObj.GetLocalizedText(textid);
                    if (text.Length >= 0)
                    {
                        dictLocalizedTextList.Add(textid, text);
                    }
                    else
                    {
                        dictLocalizedTextList.Clear();
                        break;
                    }
                }
                // Assignment happens only when the dictionary holds entries, so a cleared
                // dictionary keeps the current control texts.
                if (dictLocalizedTextList.Count > 0)
                {
                    lblClient.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_LABEL_CLIENT];
                    lblUser.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_LABEL_USER];
                    lblPassword.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_LABEL_PASSWORD];
                    lblLanguage.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_LABEL_LANGUAGE];
                    groupBoxUserData.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_GROUPTITLE_USERDATA];
                    // The title is set here, and Logon appends the group name or the proxy suffix
                    // to it after this call on every pass.
                    Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_USER_DIALOG_TITLE];
                    butOk.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_OK_BUTTON];
                    butCancel.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_CANCEL_BUTTON];
                    butPassword.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_PASSWORD_BUTTON];
                    butSystem.Text = dictLocalizedTextList[(short)TEXT_IDS.WDTL_SYSTEM_BUTTON];
                }
                dictLocalizedTextList.Clear();
                logonDialogTextIds.Clear();
            }
            catch (Exception)
            {
            }
        }

        ///
        /// Setting localized for Label , Group , Radio button text in the dialog
        /// 
        /// 
        private void SetLocalizedTextForPasswordDialog(ref Dictionary<short, string> dictionary)
        {
            // Adds to the dictionary the caller passes rather than creating one. The caller must
            // pass an empty dictionary, because Add throws on a key already present and the catch
            // then leaves only the entries added so far. Each ChangePassword loop creates a new
            // dictionary before calling.
            try
            {
                ArrayList passwordTextIds = new ArrayList();
                passwordTextIds.Add((short)TEXT_IDS.WDTL_LABEL_PASSWORD);
                passwordTextIds.Add((short)TEXT_IDS.WDTL_LABEL_NEWPASSWORD);
                passwordTextIds.Add((short)TEXT_IDS.WDTL_LABEL_REPEATPASSWORD);
                passwordTextIds.Add((short)TEXT_IDS.WDTL_OK_BUTTON);
                passwordTextIds.Add((short)TEXT_IDS.WDTL_CANCEL_BUTTON);

                string text;
                foreach (short textid in passwordTextIds)
                {
                    text = logonWrapObj.GetLocalizedText(textid);
                    if (text.Length >= 0)
                    {
                        dictionary.Add(textid, text);
                    }
                    else
                    {
                        dictionary.Clear();
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// 
        /// enable change pasword button if client, username and password textbox has value.
        /// 
        /// returns a boolean value
        private bool IsEnablePasswordButton()
        {
            bool isEnabled = true;
            // RFC_TRACE is read from the process environment. A numeric value of 1 or more leaves
            // the Password button as it is and returns false; a value that is not a number counts
            // as no trace.
            string rfcTrace = Environment.GetEnvironmentVariable("RFC_TRACE");
            if (rfcTrace != null && (rfcTrace.Length) > 0)
            {
                int nTraceLevel;
                if (int.TryParse(rfcTrace, out nTraceLevel) && nTraceLevel >= 1)
                {
                    isEnabled = false;
                }
            }

            // The Password button is enabled only when client, user and password are all
            // non-empty, the same test OkButtonEnabled uses for Ok. In SNC SSO mode the asterisk
            // placeholder counts as a password.
            if (isEnabled)
            {
                if (txtClient.Text.Length > 0 &&
                    txtUser.Text.Length > 0 && txtPassword.Text.Length > 0)
                {
                    butPassword.Enabled = true;
                }
                else
                {
                    butPassword.Enabled = false;
                }
            }
            return isEnabled;
        }
        #endregion

        #region Logon
        public LogonCredentialDlg()
        {
            // Each dialog instance gets its own wrappers and an empty message list; aTimer, being
            // static, is shared by all instances.
            InitializeComponent();
            this.logonWrapObj = new LogonControl_Wrapper();
            this.nco3WrapObj = new NCO3_Wrapper();
            this.strMessageTextList = new ArrayList();
            TraceLog.Instance.WriteLog("Log Start");
        }

        public bool CreateNewLogonConnection()
        {
            // Delegates to logonWrapObj and returns its result unchanged.
            return logonWrapObj.SetNewConnection();
        }

        private RfcDestination VerifyLogon(ref RfcConfigParameters rfcConfigParam, bool isProxyRunning)
        {
            // Reads client, user, password and language from the text boxes. The wrapper and the
            // parameters are passed by ref, so the callee can replace them. The result is stored
            // in the field as well as returned, which is how butPassword_Click leaves a
            // destination for Logon to inspect.
            this.rfcDestination = nco3WrapObj.Logon(this.txtClient.Text, this.txtUser.Text, this.txtPassword.Text, this.txtLanguage.Text, ref logonWrapObj, ref rfcConfigParam, isProxyRunning);
            return rfcDestination;
        }
        private void SetTimer()
        {
            // The seconds count is copied for the label text before the timer is rebuilt.
            nAutoLogon = logonWrapObj.AutoLogon;
            // Unhooking and disposing the previous timer keeps a timer from an earlier pass or
            // instance from firing OnTimedEvent.
            if (aTimer != null)
            {
                aTimer.Stop();
                aTimer.Elapsed -= OnTimedEvent;
                aTimer.Dispose();
            }
            // Interval in milliseconds: AutoLogon 5 gives 5000 ms. With AutoReset false the timer
            // fires once, not repeatedly.
            aTimer = new System.Timers.Timer(logonWrapObj.AutoLogon * 1000);
            aTimer.AutoReset = false;
            aTimer.Elapsed += OnTimedEvent;
            aTimer.Enabled = true;
            lblAutoLogon.Visible = true;
            // Shows the full count, for example "Automatic Logon in 5 seconds...".
            lblAutoLogon.Text = "Automatic Logon in " + nAutoLogon.ToString() + " seconds...";
            nAutoLogon--;
        }

        /// 
        /// Auto logon timer elapsed - close the dialog with Ok
        /// 
        private void OnTimedEvent(object source, System.Timers.ElapsedEventArgs e)
        {
            // Setting DialogResult on the modal form ends ShowDialog with OK. Logon handles that
            // like the Ok button, but passwordDlgResult keeps whatever value it last had.
            this.DialogResult = DialogResult.OK;
        }

        /// 
        /// Display group in the SAP Frontend
        /// 
        /// Windows Handle
        /// RFC connection parameter
        /// get the system name from user.
        /// the system name buffer.
        /// 
        public RfcDestination Logon(Int64 hWnd, ref RfcConfigParameters rfcConfigParam, bool isSilent)
        {
            #region Variables typed in the Logon Dialog
            // Holds the return value of DisplayR3SystemList. Logon treats true as a cancelled
            // system list and returns null. The proxy branch does not assign it, so it keeps the
            // previous pass's value, which can only be false there.
            bool ret = false;
            DIALOGMODE dialogmode = DIALOGMODE.FULLDIALOG;
            String user = "";
            String password = "";
            String strLanguage = "";
            String client = "";
            bool isProxyRunning = false;
            #endregion

            // Focus goes to the System button before the fields are filled; the focus logic
            // further down can move it to the first empty field.
            this.butSystem.Focus();
            if (!isSilent)
            {
                // Each pass rebuilds the parameters, the system selection, the field values and
                // the title, then shows the form. The loop ends only by a return or by the break
                // after a connection attempt; every continue repeats the whole pass, system list
                // included.
                while (true)
                {
                    // Local values are reset so that nothing from a rejected pass leaks into the
                    // registry defaults or the text boxes.
                    client = user = password = strLanguage = "";
                    isProxyRunning = false;

                    // The working copy is reused and cleared rather than replaced, then refilled
                    // from the caller's parameters. Edits made in an earlier pass therefore do not
                    // survive into the next one.
                    if (this.rfcConfigParams == null)
                    {
                        this.rfcConfigParams = new RfcConfigParameters();
                    }
                    else
                    {
                        this.rfcConfigParams.Clear();
                    }

                    if (this.rfcConfigParams != null && rfcConfigParam != null)
                    {
                        foreach (KeyValuePair<string, string> entry in rfcConfigParam)
                        {
                            this.rfcConfigParams[entry.Key] = rfcConfigParam[entry.Key];
                        }
                    }

                    String systemID = "";

                    // A non-empty system ID from the caller leads to the short dialog, unless the
                    // System button was just pressed. The proxy check still runs and may switch to
                    // the registry branch.
                    if (this.rfcConfigParams.ContainsKey(RfcConfigParameters.SystemID) && this.rfcConfigParams[RfcConfigParameters.SystemID].Length > 0 &&
                        systemDialogDisplay == false)
                    {
                        this.systemDialogDisplay = false;
                        isProxyRunning = this.IsProxyProcessRunning();
                        dialogmode = DIALOGMODE.SHORTDIALOG;
                        systemID = this.rfcConfigParams[RfcConfigParameters.SystemID];
                    }
                    // user presses the system button
                    else if (this.systemDialogDisplay == true)
                    {
                        // After the System button the full dialog is forced once; resetting the
                        // flag makes the following pass fall back to the normal rules.
                        dialogmode = DIALOGMODE.FORCEFULLDIALOG;

                        this.systemDialogDisplay = false;
                    }
                    else
                    {
                        // With no preset system ID, a running proxy with its registry values skips
                        // the system list and takes the registry branch below.
                        isProxyRunning = this.IsProxyProcessRunning();

                        if (isProxyRunning == true)
                        {
                            this.systemDialogDisplay = false;
                        }
                        dialogmode = GetDisplayDialogMode();
                    }

                    //user presses the system button
                    if (dialogmode == DIALOGMODE.RESETCONFIGPARAMS)
                    {
                        this.systemDialogDisplay = false;
                    }

                    string groupName = "";
                    // DisplayR3SystemList shows the system selection for the given window handle
                    // and mode, and fills rfcConfigParams by ref. systemID is empty unless the
                    // short dialog was chosen.
                    if (isProxyRunning == false)
                    {
                        // this branch =>
                        // user pressing the System button 
                        //OR 
                        // Silent Logon = N, no SID and NIBW not running
                        ret = this.logonWrapObj.DisplayR3SystemList(hWnd, ref rfcConfigParams, isSilent, (int)dialogmode, systemID);

                        // In SNC SSO mode the password box is disabled and filled with asterisks.
                        // The placeholder makes OkButtonEnabled, IsEnablePasswordButton and the
                        // auto-logon condition see a non-empty password.
                        if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO)
                        {
                            TraceLog.Instance.WriteLog("Logon: SNC is TRUE and SNCWithNoSSO is false");
                            txtPassword.Enabled = false;
                            txtPassword.Text = "*******";
                        }
                        else
                        {
                            txtPassword.Text = "";
                            txtPassword.Enabled = true;
                        }
                        TraceLog.Instance.WriteLog("Logon: Cancel button pressed " + ret.ToString());
                        // The system ID from the wrapper keys the stored defaults read and written
                        // through the registry, and is appended to the form title.
                        groupName = this.logonWrapObj.GetSystemID();
                    }
                    else if (isProxyRunning == true)
                    {
                        // this branch =>
                        // Silent Logon = N, no SID but NIBW is running
                        if (rfcConfigParams.ContainsKey(RfcConfigParameters.GatewayHost))
                        {
                            // No system list is shown on this branch. The gateway host becomes
                            // localhost, and the system ID, system number and message server host
                            // come from the proxy registry values read just below, each replacing
                            // an existing key or adding a missing one. groupName stays empty, so
                            // the title gets the proxy suffix instead.
                            rfcConfigParams[RfcConfigParameters.GatewayHost] = WDTL_BWCONNECT_LOCALHOST;
                        }
                        else
                        {
                            rfcConfigParams.Add(RfcConfigParameters.GatewayHost, WDTL_BWCONNECT_LOCALHOST);
                        }

                        string strSystemId = "";
                        string strSystemNumber = "";
                        string strApplicationServer = "";
                        string strGatewayHost = "";
                        GetRegValueForProxy(ref strSystemId, ref strSystemNumber, ref strApplicationServer, ref strGatewayHost);
                        // set the system id, system number and application server from the registry value
                        if (rfcConfigParams.ContainsKey(RfcConfigParameters.SystemID))
                        {
                            rfcConfigParams[RfcConfigParameters.SystemID] = strSystemId;
                        }
                        else
                        {
                            rfcConfigParams.Add(RfcConfigParameters.SystemID, strSystemId);
                        }
                        if (rfcConfigParams.ContainsKey(RfcConfigParameters.SystemNumber))
                        {
                            rfcConfigParams[RfcConfigParameters.SystemNumber] = strSystemNumber;
                        }
                        else
                        {
                            rfcConfigParams.Add(RfcConfigParameters.SystemNumber, strSystemNumber);
                        }
                        if (rfcConfigParams.ContainsKey(RfcConfigParameters.MessageServerHost))
                        {
                            rfcConfigParams[RfcConfigParameters.MessageServerHost] = strApplicationServer;
                        }
                        else
                        {
                            // The ApplicationServer registry value is stored as MessageServerHost.
                            rfcConfigParams.Add(RfcConfigParameters.MessageServerHost, strApplicationServer);
                        }
                    }
                    if (ret == false)
                    {
                        // user pressed ok
                        String user1 = user = password = strLanguage = client = "";

                        // Stored defaults for groupName come first; non-empty User and Client
                        // entries in the caller's parameters then replace them. The caller's
                        // object is read here, not the working copy.
                        bool valuesRetrieved = this.logonWrapObj.GetDefaultValuesFromRegistry(ref groupName, ref client, ref user, ref strLanguage, ref password);
                        if (rfcConfigParam.ContainsKey(RfcConfigParameters.User))
                        {
                            user1 = rfcConfigParam[RfcConfigParameters.User];
                            if (user1.Length > 0)
                            {
                                user = user1;
                            }
                            user1 = "";
                        }
                        if (rfcConfigParam.ContainsKey(RfcConfigParameters.Client))
                        {
                            user1 = rfcConfigParam[RfcConfigParameters.Client];
                            if (user1.Length > 0)
                            {
                                client = user1;
                            }
                            user1 = "";
                        }
                        if (rfcConfigParam.ContainsKey(RfcConfigParameters.Password))
                        {
                            user1 = rfcConfigParam[RfcConfigParameters.Password];
                            if (user1.Length > 0)
                            {
                                // A preset password from the caller goes straight into the text
                                // box, whether or not stored defaults were found.
                                txtPassword.Text = user1;
                            }
                            user1 = "";
                        }
                        if (rfcConfigParam.ContainsKey(RfcConfigParameters.Language))
                        {
                            // Language is considered only when the caller's parameters have a
                            // Language key. A typed language wins and is written back into the
                            // caller's object; otherwise the caller's non-empty value is used.
                            if (this.txtLanguage.Text.Length > 0) // user entered language
                            {
                                strLanguage = this.txtLanguage.Text;
                                rfcConfigParam[RfcConfigParameters.Language] = strLanguage;
                            }
                            else
                            {
                                user1 = rfcConfigParam[RfcConfigParameters.Language];
                                if (user1.Length > 0)
                                {
                                    strLanguage = user1;
                                }
                            }
                            user1 = "";
                        }


                        // Client, user and language reach the text boxes only when stored defaults
                        // were retrieved. Without them the caller's User and Client overrides are
                        // not shown, while a preset password already is.
                        if (valuesRetrieved == true)
                        {
                            this.txtClient.Text = client;
                            this.txtUser.Text = user;
                            this.txtLanguage.Text = strLanguage;

                            // Focus goes to the first field that still needs input, in the order
                            // client, user, enabled password and language, and otherwise to the Ok
                            // button.
                            if (client == null) // should not happen
                            {
                                this.txtClient.Select();
                            }
                            else if (client != null && client.Length <= 0)
                            {
                                this.txtClient.Select();
                            }
                            else if (user != null && user.Length <= 0)
                            {
                                this.txtUser.Select();
                            }
                            else if ((txtPassword.Enabled && (txtPassword.Text == "")))
                            {
                                this.txtPassword.Select();
                            }
                            else if (this.txtLanguage.Text == "")
                            {
                                this.txtLanguage.Select();
                            }
                            else
                            {
                                this.butOk.Focus();
                            }

                        }
                    }
                    else
                    {
                        TraceLog.Instance.WriteLog("Cancel button is pressed \r\n");
                        // The system list was cancelled: the timer is stopped and Logon returns
                        // null without showing the credential form.
                        if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                        {
                            aTimer.Enabled = false;
                        }
                        return null;
                    }

                    // Auto logon is armed only in SNC SSO mode with AutoLogon above zero and all
                    // three fields filled. For example, AutoLogon 5 closes the form with OK after
                    // five seconds unless a button handler stops the timer first.
                    if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 &&
                        txtClient.Text.Length > 0 && txtUser.Text.Length > 0 && txtPassword.Text.Length > 0)
                    {
                        SetTimer();
                    }
                    //
                    // Setting localized text for Label , Group , Radio button text in the dialog
                    //
                    SetLocalizedTextForLogonDialog();

                    // The title was just reset by SetLocalizedTextForLogonDialog. It gets the
                    // proxy suffix when the registry branch ran, or the system ID when one is
                    // known.
                    if (isProxyRunning)
                    {
                        Text = Text + " at OSS";
                    }
                    else if (groupName != null && groupName.Length > 0)
                    {
                        Text = Text + " " + groupName;
                    }

                    IsEnablePasswordButton();
                    // Deletes the proxy registry values before every display. On a later pass
                    // IsProxyProcessRunning then finds no System value and returns false, so the
                    // system list is shown.
                    ClearProxyForNIBWConnection();

                    // Modal; ShowDialog returns once a button handler or the auto-logon timer sets
                    // DialogResult.
                    dlgRet = ShowDialog();

                    // The System button closes the form with Cancel but sets systemDialogDisplay.
                    // That skips this block, and the loop reopens the system list in
                    // FORCEFULLDIALOG mode.
                    if (this.systemDialogDisplay == false)
                    {
                        // Either the Cancel button flag or a plain Cancel result, such as closing
                        // the window, makes Logon return null. The flag is reset so the next call
                        // starts clean.
                        if (this.bCancelLogonCredentialPressed || this.DialogResult == DialogResult.Cancel) // Cancel button is pressed
                        {
                            this.bCancelLogonCredentialPressed = false;
                            this.rfcDestination = null;
                            return this.rfcDestination;
                        }
                        //ignore password change result
                        if ((passwordDlgResult != DialogResult.OK) && (this.rfcDestination != null))
                        {
                            continue;
                        }

                        // butPassword_Click could not log on and set passwordDlgResult to Cancel;
                        // the form is shown again.
                        if ((dlgRet == DialogResult.OK) && (this.rfcDestination == null))
                        {
                            if (passwordDlgResult != DialogResult.OK)
                            { continue; }
                        }

                        // Any result other than OK returns null when there is no destination, and
                        // repeats the pass when there is one.
                        if (dlgRet != DialogResult.OK)
                        {
                            if (this.rfcDestination == null)
                            {
                                return this.rfcDestination;
                            }
                            else if (this.rfcDestination != null)
                            {
                                continue;
                            }
                            return this.rfcDestination;
                        }

                        // Ok button is pressed - Connect to Server
                        if (ret == false)
                        {
                            // Connects with the current text box values. A null result repeats the
                            // pass. Only one attempt ends in the break below, whether it succeeded
                            // or threw.
                            RfcDestination rfc = null;
                            try
                            {
                                string pwd = txtPassword.Text;

                                rfc = VerifyLogon(ref rfcConfigParams, isProxyRunning);

                                if (rfc == null)
                                {
                                    continue;
                                }

                                if (rfc != null)
                                {
                                    // The client, user and language the destination actually used
                                    // are saved back as defaults with groupName. password holds
                                    // the value from stored defaults, or empty when none were
                                    // found, not the text box contents.
                                    client = rfc.Client;
                                    user = rfc.User;
                                    strLanguage = rfc.Language;
                                    logonWrapObj.SetDefaultFromRegistry(ref groupName, ref client, ref user, ref strLanguage, ref password);
                                    this.rfcDestination = rfc;
                                    // The initial-password check runs only when the working
                                    // parameters carry a Password entry. A false result drops the
                                    // destination, and the break below then returns null.
                                    if (rfcConfigParams.ContainsKey(RfcConfigParameters.Password))
                                    {
                                        pwd = rfcConfigParams[RfcConfigParameters.Password];
                                        if (!CheckForInitialPassword(this.rfcDestination, pwd))
                                        {
                                            if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                                            {
                                                aTimer.Enabled = false;
                                            }
                                            this.rfcDestination = null;
                                        }
                                        // A cancelled password dialog inside the check drops the
                                        // destination and shows the form again.
                                        if (passwordDlgResult != DialogResult.OK)
                                        {
                                            if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                                            {
                                                aTimer.Enabled = false;
                                            }
                                            this.rfcDestination = null;
                                            continue;
                                        }
                                    }
                                }

                            }
                            catch (Exception)
                            {
                                // Any exception during connection or the password check stops the
                                // timer and is only logged. The break then returns whatever
                                // rfcDestination holds at that point.
                                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                                {
                                    aTimer.Enabled = false;
                                }
                                TraceLog.Instance.WriteLog("RFC Destination failed \r\n");
                            }
                            break;
                        }
                    }
                }
                return this.rfcDestination;
            }
            else
            {
                // Silent path: no form is shown. The caller's parameters are copied into the
                // working copy and verified directly by nco3WrapObj.
                if (this.rfcConfigParams == null)
                {
                    this.rfcConfigParams = new RfcConfigParameters();
                }
                else
                {
                    this.rfcConfigParams.Clear();
                }

                if (this.rfcConfigParams != null && rfcConfigParam != null)
                {
                    foreach (KeyValuePair<string, string> entry in rfcConfigParam)
                    {
                        this.rfcConfigParams[entry.Key] = rfcConfigParam[entry.Key];
                    }
                }
                rfcDestination = nco3WrapObj.VerifySilentLogon(ref rfcConfigParams);
                return this.rfcDestination;
            }
        }
        /// 
        /// set the dialog mode based on the input parameters.
        /// 
        /// return an integer value.
        private DIALOGMODE GetDisplayDialogMode() // get the dialog
        {
            // Returns RESETCONFIGPARAMS only when the System button flag is set, and FULLDIALOG
            // otherwise.
            if (systemDialogDisplay == true)
            {
                return DIALOGMODE.RESETCONFIGPARAMS;
            }
            else
            {
                return DIALOGMODE.FULLDIALOG;
            }
        }

        /// 
        /// event handler for Ok button
        /// 
        /// 
        /// 
        private void butOk_Click(object sender, System.EventArgs e)
        {
            // Stops the timer, closes the form with OK and resets passwordDlgResult. An earlier
            // cancelled password change then no longer makes Logon repeat the pass.
            if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
            {
                aTimer.Enabled = false;
            }
            this.DialogResult = DialogResult.OK;
            passwordDlgResult = DialogResult.OK;
        }

        /// 
        /// event handler for Cancel button
        /// 
        /// 
        /// 
        private void butCancel_Click(object sender, System.EventArgs e)
        {
            // Stops the timer and sets the flag that makes Logon return null, even if DialogResult
            // is later overwritten.
            if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
            {
                aTimer.Enabled = false;
            }
            this.DialogResult = DialogResult.Cancel;
            this.bCancelLogonCredentialPressed = true;
        }

        /// 
        /// Event handler for Sytem Button
        /// 
        /// 
        /// 
        private void butSystem_Click(object sender, System.EventArgs e)
        {
            // Closes the form with Cancel, but the flag makes Logon reopen the system list instead
            // of returning null. The timer is left as it is here.
            this.DialogResult = DialogResult.Cancel;
            systemDialogDisplay = true;
        }

        /// 
        /// Event handler for Password Button
        /// 
        /// 
        /// 
        private void butPassword_Click(object sender, System.EventArgs e)
        {
            if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
            {
                aTimer.Enabled = false;
            }
            // Setting DialogResult here closes the form with OK once the handler returns. Logon
            // then decides from passwordDlgResult and rfcDestination whether to reshow the form or
            // connect.
            this.DialogResult = DialogResult.OK;
            passwordDlgResult = DialogResult.OK;
            try
            {
                int nChangePasswordResult = 0;
                // Logs on again and retries while ChangePassword returns 0, so the password dialog
                // reappears after each failed change. The loop ends on 1 (changed or not needed),
                // on 2 (cancelled), or by a return when the logon itself fails.
                do
                {
                    //Verify connection first
                    this.rfcDestination = VerifyLogon(ref rfcConfigParams, false);
                    if (this.rfcDestination == null)
                    {
                        passwordDlgResult = DialogResult.Cancel;
                        return;
                    }

                    //Change password
                    nChangePasswordResult = 0;
                    if (this.rfcDestination != null)
                    {
                        if (rfcConfigParams.ContainsKey(RfcConfigParameters.Password))
                        {
                            // A preset Password parameter is handed to the dialog; otherwise the
                            // dialog starts with an empty string.
                            nChangePasswordResult = this.ChangePassword(ref this.rfcDestination, rfcConfigParams[RfcConfigParameters.Password]);
                        }
                        else
                        {
                            nChangePasswordResult = this.ChangePassword(ref this.rfcDestination, "");
                        }
                    }
                } while (nChangePasswordResult == 0);

                //Cancel change password
                if (nChangePasswordResult == 2)
                {
                    // Logon sees Cancel together with a live destination and shows the credential
                    // form again instead of connecting.
                    passwordDlgResult = DialogResult.Cancel; // to skip password check in Ok service
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region general RFC functions
        /// 
        /// check for initial password
        /// 
        /// the RFC destination
        /// the paassword
        ///  check for initial password
        private bool CheckForInitialPassword(RfcDestination rfcDestination, string password)
        {
            // RfcLoginCheckRfc returns false when the check module completes, and then no change
            // is attempted. Only a failing check leads on to the password change.
            if (!RfcLoginCheckRfc(rfcDestination))
            {
                return true;
            }

            // Foreground mode shows the password dialog. RFC_TRACE is read at user scope first,
            // and at machine scope only when the user variable is absent; any non-empty value
            // other than "0" turns foreground mode off. For example, user RFC_TRACE "0" with
            // machine RFC_TRACE "2" stays in foreground mode.
            bool useForegroundMode = true;

            string rfcTrace = Environment.GetEnvironmentVariable("RFC_TRACE", EnvironmentVariableTarget.User);
            if (rfcTrace != null)
            {
                if (rfcTrace.Length > 0 &&
                    rfcTrace != "0"
                    )
                {
                    useForegroundMode = false;
                }
            }
            else
            {
                rfcTrace = Environment.GetEnvironmentVariable("RFC_TRACE", EnvironmentVariableTarget.Machine);
                if (rfcTrace != null)
                {
                    if (rfcTrace.Length > 0 &&
                                    rfcTrace != "0"
                                    )
                    {
                        useForegroundMode = false;
                    }
                }
            }

            if (useForegroundMode)
            {
                // Foreground mode succeeds only when ChangePassword reports 1; a failure or cancel
                // gives false.
                if (ChangePassword(ref rfcDestination, password) == 1)
                {
                    return true;
                }
                return false;
            }

            // Background mode attaches the GUI and makes a single change call with the same
            // password; the loop always runs once. A failed call hides the GUI again. The method
            // returns true whenever the attach succeeded, whatever the change call returned.
            if (this.RfcSystemAttachGui(rfcDestination)) // make R/3 System Visible
            {
                bool rfcUserChange = true;
                string exceptionMessageKey = "";
                while (rfcUserChange)
                {
                    if (this.RfcUserChangePasswordRfc(ref rfcDestination, password, ref exceptionMessageKey))
                    {
                        rfcUserChange = false;
                    }
                    else
                    {
                        RfcSystemInvisibleGui(rfcDestination); // exit loop hide again
                        rfcUserChange = false;
                    }
                }
            }
            else
            {
                // Only the local parameter is cleared here; Logon clears its own field when this
                // method returns false.
                rfcDestination = null;
                return false;
            }
            return true;
        }

        private bool IsPasswordChangeRequiredForSSO(RfcDestination rfcDestination)
        {
            bool bPasswordChangeRequired = true;
            // Check password for SSO login if password change is needed
            try
            {
                // Asks for the password status of the destination's user, with a single space as
                // PASSWORD_LOGON. A PWDSTATE of 0 means no change is needed; any other value means
                // a change is required.
                IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SUSR_USER_PASSWORD_STATUS_GET").CreateFunction();
                if (rfcChangePassword != null)
                {
                    rfcChangePassword.SetValue("USERNAME", rfcDestination.User);
                    rfcChangePassword.SetValue("PASSWORD_LOGON", ' ');
                    rfcChangePassword.Invoke(rfcDestination);
                    if ((int)rfcChangePassword.GetValue("PWDSTATE") == 0)
                    {
                        return false;
                    }
                    bPasswordChangeRequired = true;
                }
            }
            catch (Exception rfcEx)
            {
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                ErrorMessageDialog.DisplayError(rfcEx);
                // After an error the message is shown and no change is requested, so
                // ChangePassword proceeds as if the password were valid.
                return false;
            }
            return bPasswordChangeRequired;
        }

        private bool RfcSystemAttachGui(RfcDestination rfcDestination)
        {
            try
            {
                // Invokes the module without inputs and reports only whether it completed; any
                // exception is shown and gives false.
                IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SYSTEM_ATTACH_GUI").CreateFunction();
                rfcChangePassword.Invoke(rfcDestination);
            }
            catch (Exception rfcEx)
            {
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                // Clears only the local parameter, not the caller's destination.
                rfcDestination = null;
                ErrorMessageDialog.DisplayError(rfcEx);
                return false;
            }

            return true;
        }

        private bool RfcSystemInvisibleGui(RfcDestination rfcDestination)
        {
            try
            {
                // Same pattern as RfcSystemAttachGui. The result is not read by
                // CheckForInitialPassword.
                IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SYSTEM_INVISIBLE_GUI").CreateFunction();
                rfcChangePassword.Invoke(rfcDestination);
            }
            catch (Exception rfcEx)
            {
                if (logonWrapObj.SNC && !logonWrapObj.SNCWithNoSSO && logonWrapObj.AutoLogon > 0 && aTimer != null)
                {
                    aTimer.Enabled = false;
                }
                ErrorMessageDialog.DisplayError(rfcEx);
                return false;
            }
            return true;
        }

        private bool RfcLoginCheckRfc(RfcDestination rfcDestination)
        {
            try
            {
                // The result is the reverse of success: true when the module throws and false when
                // it completes. CheckForInitialPassword reads true as a reason to change the
                // password.
                IRfcFunction rfcChangePassword = rfcDestination.Repository.GetFunctionMetadata("SUSR_LOGIN_CHECK_RFC").CreateFunction();
                rfcChangePassword.Invoke(rfcDestination);
            }
            catch (Exception)
            {
                return true;
            }
            return false;
        }
        #endregion

        #region Client Text Box - Enable/Disable Ok and Change Password buttons
        /// 
        /// enable the logon dialog ok button
        /// 
        /// 
        /// 
        private void txtClient_TextChanged(object sender, System.EventArgs e)
        {
            // Each edit of client, user or password recomputes both buttons; txtLanguage has no
            // handler, so language does not affect them.
            OkButtonEnabled();
            IsEnablePasswordButton();
        }

        /// 
        /// enable the logon dialog ok button
        /// 
        /// 
        /// 
        private void txtUser_TextChanged(object sender, System.EventArgs e)
        {
            OkButtonEnabled();
            IsEnablePasswordButton();
        }

        /// 
        /// enable the logon dialog ok button
        /// 
        /// 
        /// 
        private void txtPassword_TextChanged(object sender, System.EventArgs e)
        {
            OkButtonEnabled();
            IsEnablePasswordButton();
        }

        /// 
        /// enable logon button if client, username and password textbox has value.
        /// 
        private void OkButtonEnabled()
        {
            // Ok requires all three fields to be non-empty; the designer starts it disabled.
            if (txtClient.Text.Length > 0 &&
                txtUser.Text.Length > 0 && txtPassword.Text.Length > 0)
            {
                butOk.Enabled = true;
            }
            else
            {
                butOk.Enabled = false;
            }
        }
        #endregion

        #region Registry
        private void ClearProxyForNIBWConnection()
        {
            // Opens the key writable; when it is missing there is nothing to clear.
            Microsoft.Win32.RegistryKey RWRFCLOGONKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(WDTL_REG_BWRFC_LOGON, true);
            if (RWRFCLOGONKey == null) return;
            // Each value is deleted only when present, because RegistryKey.DeleteValue(name)
            // throws when the value does not exist.
            if (RWRFCLOGONKey.GetValue(WDTL_REG_SYSTEM) != null)
            {
                RWRFCLOGONKey.DeleteValue(WDTL_REG_SYSTEM);
            }
            if (RWRFCLOGONKey.GetValue(WDTL_REG_SYSTEMNUMBER) != null)
            {
                RWRFCLOGONKey.DeleteValue(WDTL_REG_SYSTEMNUMBER);
            }
            if (RWRFCLOGONKey.GetValue(WDTL_REG_APPLICATIONSERVER) != null)
            {
                RWRFCLOGONKey.DeleteValue(WDTL_REG_APPLICATIONSERVER);
            }
            if (RWRFCLOGONKey.GetValue(WDTL_REG_GRT_DATA) != null)
            {
                RWRFCLOGONKey.DeleteValue(WDTL_REG_GRT_DATA);
            }

            // The timestamp values live in the BWConnect subkey, which is opened writable and
            // closed separately from its parent.
            Microsoft.Win32.RegistryKey BWCONNECTKEY = RWRFCLOGONKey.OpenSubKey(WDTL_REG_BWCONNECT, true);
            if (BWCONNECTKEY != null)
            {
                if (BWCONNECTKEY.GetValue(WDTL_REG_APPLICATIONSERVERTS) != null)
                {
                    BWCONNECTKEY.DeleteValue(WDTL_REG_APPLICATIONSERVERTS);
                }
                if (BWCONNECTKEY.GetValue(WDTL_REG_GRT_DATATS) != null)
                {
                    BWCONNECTKEY.DeleteValue(WDTL_REG_GRT_DATATS);
                }
                BWCONNECTKEY.Close();
            }
            RWRFCLOGONKey.Close();
        }

        /// 
        /// Checks if proxy process is running on the machine, with HKCU
        /// 
        /// 
        private bool IsProxyProcessRunning()
        {
            // Returns true only when a process with this name exists, the System value is present,
            // and the BWConnect subkey can be opened. A missing subkey or parent key gives false.
            Process[] myProcesses = Process.GetProcessesByName("SAPTcpProxy");
            Microsoft.Win32.RegistryKey RWRFCLOGONKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(WDTL_REG_BWRFC_LOGON, true);
            // With no such process, stale proxy values are cleared so that later passes do not
            // read them.
            if (myProcesses.Length == 0)
            {
                if (RWRFCLOGONKey != null && RWRFCLOGONKey.GetValue(WDTL_REG_SYSTEM) != null)
                {
                    ClearProxyForNIBWConnection();
                }
                return false;
            }
            if (RWRFCLOGONKey != null && RWRFCLOGONKey.GetValue(WDTL_REG_SYSTEM) != null)
            {
                // A second, read-only handle is used to look for the BWConnect subkey.
                Microsoft.Win32.RegistryKey RWRFCLOGONKeyWithoutSlash = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(WDTL_REG_BWRFC_LOGON);

                bool isServerTsPresent = true;
                if (RWRFCLOGONKeyWithoutSlash != null)
                {
                    Microsoft.Win32.RegistryKey BWCONNECT = RWRFCLOGONKeyWithoutSlash.OpenSubKey(WDTL_REG_BWCONNECT);
                    if (BWCONNECT == null)
                    {
                        isServerTsPresent = false;
                    }
                    else
                    {
                        if (BWCONNECT.GetValue(WDTL_REG_APPLICATIONSERVERTS) != null)
                        {
                            isServerTsPresent = true;
                        }
                        BWCONNECT.Close();
                    }
                    RWRFCLOGONKeyWithoutSlash.Close();
                    RWRFCLOGONKey.Close();
                }
                else
                {
                    return false;
                }

                if (isServerTsPresent)
                {
                    return true;
                }
            }
            return false;
        }

        /// 
        /// sets the value based on the registry value
        /// 
        /// system id
        /// system number
        /// application server
        /// gateway host
        private void GetRegValueForProxy(ref string strSystemId, ref string strSystemNumber,
            ref string strApplicationServer, ref string strGatewayHost)
        {
            // All outputs start empty, so a missing key or value yields an empty string rather
            // than a stale one; present values are converted with ToString.
            strSystemId = "";
            strSystemNumber = "";
            strApplicationServer = "";
            strGatewayHost = "";
            Microsoft.Win32.RegistryKey RWRFCLOGONKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(WDTL_REG_BWRFC_LOGON);
            if (RWRFCLOGONKey == null) return;
            object strValue = RWRFCLOGONKey.GetValue(WDTL_REG_SYSTEM);
            if (strValue != null)
            {
                strSystemId = strValue.ToString();
            }
            strValue = RWRFCLOGONKey.GetValue(WDTL_REG_SYSTEMNUMBER);
            if (strValue != null)
            {
                strSystemNumber = strValue.ToString();
            }
            strValue = RWRFCLOGONKey.GetValue(WDTL_REG_APPLICATIONSERVER);
            if (strValue != null)
            {
                strApplicationServer = strValue.ToString();
            }
            strValue = RWRFCLOGONKey.GetValue(WDTL_REG_GRT_DATA);
            if (strValue != null)
            {
                strGatewayHost = strValue.ToString();
            }
            RWRFCLOGONKey.Close();
        }
        #endregion

        /// <summary>
        /// Members number consecutively from 1 and are cast to short as IDs for GetLocalizedText,
        /// so inserting or removing a member shifts every later ID. For example, WDTL_LABEL_CLIENT
        /// is 2 and WDTL_USER_DIALOG_TITLE is 10.
        /// </summary>
        private enum TEXT_IDS
        {
            WDTL_GROUPTITLE_USERDATA = 1,
            WDTL_LABEL_CLIENT,
            WDTL_LABEL_USER,
            WDTL_LABEL_PASSWORD,
            WDTL_LABEL_LANGUAGE,
            WDTL_OK_BUTTON,
            WDTL_CANCEL_BUTTON,
            WDTL_SYSTEM_BUTTON,
            WDTL_PASSWORD_BUTTON,
            WDTL_USER_DIALOG_TITLE,

            WDTL_SYSTEM_TITLE,
            WDTL_OK_BUTTON_SYSTEMTAB,
            WDTL_CANCEL_BUTTON_SYSTEMTAB,
            WDTL_SYSTEMDEFAULT_CHECKBOX_SYSTEMTAB,

            WDTL_GROUP_TITLE,
            WDTL_OK_BUTTON_GROUPTAB,
            WDTL_CANCEL_BUTTON_GROUPTAB,
            WDTL_SYSTEMDEFAULT_CHECKBOX_GROUPTAB,
            WDTL_LABEL_SYSTEM,
            WDTL_LABEL_GROUPNAME,
            WDTL_LABEL_MESSAGESERVER,
            WDTL_LABEL_SAPROUTER,

            WDTL_SERVER_TITLE,
            WDTL_OK_BUTTON_SERVERTAB,
            WDTL_CANCEL_BUTTON_SERVERTAB,
            WDTL_SYSTEMDEFAULT_CHECKBOX_SERVERTAB,
            WDTL_LABEL_SYSTEM_SERVERTAB,
            WDTL_LABEL_HOST,
            WDTL_LABEL_SYSTEMNUMBER,
            WDTL_LABEL_SAPROUTER_SERVERTAB,

            WDTL_ADVANCED_TITLE,
            WDTL_OK_BUTTON_ADVANCEDTAB,
            WDTL_CANCEL_BUTTON_ADVANCEDTAB,
            WDTL_SYSTEMDEFAULT_CHECKBOX_ADVANCEDTAB,
            WDTL_AUTOLOGON_CHECKBOX,
            WDTL_LABEL_MILLISECONDS,
            WDTL_LABEL_CODEPAGE,
            WDTL_TRACEON_CHECKBOX,
            WDTL_LOWSPEEDCONN_CHECKBOX,
            WDTL_ABAPDEBUG_CHECKBOX,
            WDTL_LABEL_ADDITIONALROUTER,
            WDTL_SAPRFC_CHECKBOX,
            WDTL_LABEL_DESTINATION,

            WDTL_LOGONFULLDLG_TITLE,
            WDTL_CHANGEPASSWORDDLG_TITLE,
            WDTL_CHANGEPASSWDDLG_TITLE,
            /// <summary>
            /// The password dialog's first label uses WDTL_LABEL_PASSWORD (4) rather than this
            /// member (47), together with WDTL_LABEL_NEWPASSWORD (48) and WDTL_LABEL_REPEATPASSWORD
            /// (49).
            /// </summary>
            WDTL_LABEL_OLDPASSWORD,
            WDTL_LABEL_NEWPASSWORD,
            WDTL_LABEL_REPEATPASSWORD,
            WDTL_OK_BUTTON_PASSWORDDLG,
            WDTL_CANCEL_BUTTON_PASSWORDDLG,

            // Error message texts
            WDTL_INVALID_OLD_PASSWD_LENGTH,
            WDTL_INVALID_NEW_PASSWD_LENGTH,
            WDTL_INVALID_REPEAT_PASSWD_LENGTH,
            WDTL_PASSWORD_NOTIDENTICAL,
            WDTL_MSGBOX_TITLE,


            WDTL_NOERROR_DISPLAY,
            WDTL_ERRORGROUP,
            WDTL_RFCERROR_PGM,
            WDTL_RFC_ERROR_COMMUNICATION,
            WDTL_RFC_ERROR_LOGON_FAILURE,
            WDTL_RFC_ERROR_SYSTEM_FAILURE,
            WDTL_RFC_ERROR_APPLICATION_EXCEPTION,
            WDTL_RFC_ERROR_RESOURCE,
            WDTL_RFC_ERROR_PROTOCOL,
            WDTL_RFC_ERROR_INTERNAL,
            WDTL_RFC_ERROR_CANCELLED,
            WDTL_RFC_ERROR_BUSY,
            WDTL_UNKNOWN,
            WDTL_MESSAGE,

            WDTL_SSOLOGININFO, // for single sing-on 

            //sec
            WDTL_PASSWORD_NOT_ALLOWED,
            WDTL_PASSWORD_NOT_ALLOWED_DETAILS,
            WDTL_PASSWORD_NOT_ALLOWED_MOREDETAILS,
            WDTL_LOGONREQUEST,

            WDTL_CHANGE_NOT_ALLOWED,
            WDTL_PASSWORD_PERDAYCHANGE,
            WDTL_PASSWORD_MOREDETAILS,
            WDTL_PASSWORD_LOGONREQUEST,
            WDTL_SUSR_CHANGE_PASSWD,            // security
        }
    }
}
