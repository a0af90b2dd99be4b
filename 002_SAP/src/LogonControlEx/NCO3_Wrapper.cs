/*
 * Merges logon input into the caller's RfcConfigParameters, then gets a destination from the SAP
 * .NET Connector's RfcDestinationManager and pings it to confirm the connection. Logon takes one
 * of two paths. With a proxy running, it adds only client, user, password and language. Otherwise
 * it also copies SNC, server, system number, router, group, system ID, code page, debug and trace
 * settings from the LogonControl_Wrapper object. Some keys already in the dictionary are kept and
 * others are overwritten, as each block notes. VerifySilentLogon skips the merge and connects with
 * the parameters as given, and both methods return null after showing an error dialog when
 * anything throws.
 */
using System;
using System.Text.RegularExpressions;


namespace SAP.LogonControlEx
{
    class NCO3_Wrapper
    {
        /**
         * RFC Configuration parameters declaration 
         */

        const string CLIENT = "CLIENT";
        /// <summary>
        /// Key names used both to look up and to insert entries in RfcConfigParameters.
        /// </summary>
        const string USER = "USER";
        const string PASSWD = "PASSWD";
        const string ASHOST = "ASHOST";
        const string MSHOST = "MSHOST";
        const string SYSNR = "SYSNR";
        const string LANG = "LANG";
        const string SNC_PARTNERNAME = "SNC_PARTNERNAME";
        const string SNC_MODE = "SNC_MODE";
        const string SNC_QOP = "SNC_QOP";
        const string SNC_SSO = "SNC_SSO";
        const string ABAP_DEBUG = "ABAP_DEBUG";
        const string SYSID = "SYSID";
        const string GROUP = "GROUP";
        const string SAP_ROUTER = "SAPROUTER";
        const string MSSERV_PORT = "MSSERV";
        const string CODEPAGE = "CODEPAGE";

        /// <summary>
        /// Holds the destination from the latest Logon or VerifySilentLogon call. It is assigned
        /// before Ping, so after a failed Ping it still refers to the destination that failed,
        /// while the method returns null.
        /// </summary>
        private SAP.Middleware.Connector.RfcDestination rfcDestination = null;


        /// <summary>
        /// Reports only whether the key is present, not its value, so a key holding an empty string
        /// counts as existing and blocks the "add only if absent" branches in Logon.
        /// </summary>
        private bool CheckConfigExists(string strVal, ref SAP.Middleware.Connector.RfcConfigParameters  rfcConfigParam)
        {
            if (rfcConfigParam.ContainsKey(strVal))
            {
                return true;
            }
            return false;
        }


        /// <summary>
        /// Adds or updates a key, but only with a non-empty value, so this helper can never clear
        /// an existing entry.
        /// </summary>
        private void AddConfigParams(string strKey, string strValue, ref SAP.Middleware.Connector.RfcConfigParameters rfcConfigParam)
        {
            // An empty value leaves the dictionary untouched; a null value would throw here and be
            // caught by Logon's general handler.
            if (strValue.Length > 0)
            {
                if (rfcConfigParam.ContainsKey(strKey))
                {
                    String strCmpvalue = rfcConfigParam[strKey];
                    // The write happens only when the stored value differs under a
                    // culture-sensitive comparison.
                    if (String.Compare(strValue, strCmpvalue, StringComparison.CurrentCulture) != 0)
                    {
                        rfcConfigParam[strKey] = strValue;
                    }
                }
                else
                {
                    rfcConfigParam.Add(strKey, strValue);
                }
            }
        }

        /// <summary>
        /// Mutates the caller's rfcConfigParam in place, so the merged keys stay in that object
        /// after the call, even when the connection fails and null is returned.
        /// </summary>
        public SAP.Middleware.Connector.RfcDestination Logon(string strClient, string strUser, string strPassword, string strLanguage, ref LogonControl_Wrapper logonWrapObj, ref SAP.Middleware.Connector.RfcConfigParameters rfcConfigParam, bool isProxyRunning)
        {
            try
            {
                bool bExists = false;

                // On the proxy path the other settings are expected to be in rfcConfigParam
                // already, and empty arguments are skipped by AddConfigParams rather than
                // overwriting stored values.
                if (isProxyRunning)
                {
                    AddConfigParams(CLIENT,strClient,ref rfcConfigParam);

                    AddConfigParams(USER,strUser,ref rfcConfigParam);
                    
                    AddConfigParams(PASSWD,strPassword,ref rfcConfigParam);

                    AddConfigParams(LANG,strLanguage,ref rfcConfigParam);
                }
                else
                {
                    // SNC keys are only added when absent, so values already in the dictionary win
                    // over the wrapper's current SNC settings.
                    if (logonWrapObj.SNC == true)
                    {
                        String SNCName = logonWrapObj.SNCName;
                        // SNC_MODE is always "1" when SNC is on, and the quality of protection
                        // comes straight from the wrapper.
                        String SNCMode = "1";
                        String SNCQOP = logonWrapObj.SNCQuality;
                        String SNCSSO = "0";
                        //This is required to logon when there is no SSO and/or 
                        //logged in without SSO. By setting value 0 you enforce to backend to ask
                        //for password even if you are logged in successfully with some SSO.
                        if (logonWrapObj.SNCWithNoSSO == false)
                        {
                            SNCSSO = "1";
                        }
                        else
                        {
                            SNCSSO = "0";
                        }

                        bExists = CheckConfigExists(SNC_PARTNERNAME,ref rfcConfigParam);
                        if (!bExists) //no SNC Settings for the System so far
                        {
                            //add its SNC Configuration parameters.

                            rfcConfigParam.Add(SNC_PARTNERNAME, SNCName);
                        }

                        bExists = CheckConfigExists(SNC_MODE,ref rfcConfigParam);
                        if (!bExists)
                        {
                            rfcConfigParam.Add(SNC_MODE, SNCMode);
                        }

                        bExists = CheckConfigExists(SNC_QOP,ref rfcConfigParam);
                        if (!bExists)
                        {
                            rfcConfigParam.Add(SNC_QOP, SNCQOP);
                        }

                        bExists = CheckConfigExists(SNC_SSO, ref rfcConfigParam);
                        if (!bExists)
                        {
                            rfcConfigParam.Add(SNC_SSO, SNCSSO);
                        }
                        //SSO with PASSWD option.
                        if (logonWrapObj.SNCWithNoSSO == true)
                        {
                            // The password is stored only when SNC is used without SSO; with SSO
                            // the PASSWD entry is left as it is.
                            bExists = CheckConfigExists(PASSWD, ref rfcConfigParam);
                            if (bExists)
                            {
                                String strCmpvalue;
                                strCmpvalue = rfcConfigParam[PASSWD];
                                // Case-sensitive comparison, so a password differing only in
                                // letter case replaces the stored one; an empty password is still
                                // written.
                                if (String.Compare(strPassword, strCmpvalue, false) != 0)
                                {
                                    rfcConfigParam[PASSWD] = strPassword;
                                }
                            }
                            else
                            {
                                rfcConfigParam.Add(PASSWD, strPassword);
                            }
                        }
                    }
                    else
                    {
                        // Without SNC the password is always written, even when empty, replacing
                        // any stored value that differs.
                        bExists = CheckConfigExists(PASSWD,ref rfcConfigParam);
                        if (bExists)
                        {
                            String strCmpvalue;
                            strCmpvalue = rfcConfigParam[PASSWD];
                            if (String.Compare(strPassword, strCmpvalue, false) != 0)
                            {
                                rfcConfigParam[PASSWD] = strPassword;
                            }
                        }
                        else
                        {
                            rfcConfigParam.Add(PASSWD, strPassword);
                        }
                    }

                    String strMessageServer, strApplicationServer, strInst, strSystem;
                    int iSytemNumber;
                    strInst = "";
                    strSystem = "";
                    String strGroupName, strSystemColon;
                    strMessageServer = logonWrapObj.MessageServer;
                    strApplicationServer = logonWrapObj.ApplicationServer;
                    
                    // Every occurrence of "ldcs", matched in any letter case, is replaced by the
                    // lowercase text "ldci", so "LDCS01" becomes "ldci01" before it can be stored
                    // as ASHOST.
                    strApplicationServer = Regex.Replace(strApplicationServer, "ldcs", "ldci", RegexOptions.IgnoreCase);

                    iSytemNumber = logonWrapObj.SystemNumber;
                    strSystem = logonWrapObj.System;

                    strGroupName = logonWrapObj.GroupName;

                    // Pads the system number to two digits: 5 becomes "05", while 12 stays "12".
                    if (iSytemNumber < 10)
                    {
                        strInst = "0";
                        strInst += iSytemNumber.ToString();
                    }
                    else
                    {
                        strInst += iSytemNumber.ToString();
                    }

                    // CLIENT is always added or overwritten, with no empty check, so an empty
                    // client replaces a stored one.
                    bExists = CheckConfigExists(CLIENT, ref rfcConfigParam);
                    if (!bExists)
                    {
                        rfcConfigParam.Add(CLIENT, strClient);
                    }
                    else
                    {
                        String strCmpvalue = rfcConfigParam[CLIENT];
                        if (String.Compare(strClient, strCmpvalue, StringComparison.CurrentCulture) != 0)
                        {
                            rfcConfigParam[CLIENT] = strClient;
                        }
                    }

                    // The comparison ignores case, so a stored "ABC" is kept when "abc" is passed.
                    // An empty user overwrites an existing entry but is not added when the key is
                    // missing.
                    bExists = CheckConfigExists(USER, ref rfcConfigParam);
                    if (bExists)
                    {
                        String strCmpvalue = rfcConfigParam[USER];
                        if (String.Compare(strUser, strCmpvalue, true) != 0)
                        {
                            rfcConfigParam[USER] = strUser;
                        }
                    }
                    else if (strUser.Length > 0)
                    {
                        rfcConfigParam.Add(USER, strUser);
                    }

                    // MSHOST and ASHOST are added only when missing and non-empty, and are never
                    // overwritten here.
                    bExists = CheckConfigExists(MSHOST, ref rfcConfigParam);
                    if (!bExists && strMessageServer.Length > 0)
                    {
                        rfcConfigParam.Add(MSHOST, strMessageServer);
                    }

                    bExists = CheckConfigExists(ASHOST, ref rfcConfigParam);
                    if (!bExists && strApplicationServer.Length > 0)
                    {
                        rfcConfigParam.Add(ASHOST, strApplicationServer);
                    }

                    // SYSNR is added only when missing; an existing system number is kept even if
                    // the wrapper's differs.
                    bExists = CheckConfigExists(SYSNR, ref rfcConfigParam);
                    if (!bExists)
                    {
                        rfcConfigParam.Add(SYSNR, strInst);
                    }

                    // A missing LANG is added only when non-empty, but an existing LANG is always
                    // replaced, even by an empty string.
                    bExists = CheckConfigExists(LANG, ref rfcConfigParam);
                    if (!bExists && strLanguage.Length > 0)
                    {
                        rfcConfigParam.Add(LANG, strLanguage);
                    }
                    else if (bExists)
                    {
                        rfcConfigParam[LANG] = strLanguage;
                    }

                    strSystemColon = "";
                    strSystemColon = logonWrapObj.SAPRouter;

                    // The else branch also runs when the key is missing and the router is empty,
                    // so the key is then assigned an empty value through the indexer.
                    bExists = CheckConfigExists(SAP_ROUTER, ref rfcConfigParam);
                    if (!bExists && strSystemColon.Length > 0)
                    {
                        rfcConfigParam.Add(SAP_ROUTER, strSystemColon);
                    }
                    else
                    {
                        rfcConfigParam[SAP_ROUTER] = strSystemColon;
                    }
                    
                    strSystemColon = "";
                    strSystemColon = logonWrapObj.MS_ServPort;

                    // The message server port follows the same add-or-assign pattern as the router
                    // above.
                    bExists = CheckConfigExists(MSSERV_PORT, ref rfcConfigParam);
                    if (!bExists && strSystemColon.Length > 0)
                    {
                        rfcConfigParam.Add(MSSERV_PORT, strSystemColon);
                    }
                    else
                    {
                        rfcConfigParam[MSSERV_PORT] = strSystemColon;
                    }

                    // GROUP and SYSID are always added or overwritten with the wrapper's values,
                    // empty or not.
                    bExists = CheckConfigExists(GROUP, ref rfcConfigParam);
                    if (!bExists)
                    {
                        rfcConfigParam.Add(GROUP, strGroupName);
                    }
                    else
                    {
                        rfcConfigParam[GROUP] = strGroupName;
                    }

                    bExists = CheckConfigExists(SYSID, ref rfcConfigParam);
                    if (!bExists)
                    {
                        rfcConfigParam.Add(SYSID, strSystem);
                    }
                    else
                    {
                        rfcConfigParam[SYSID] = strSystem;
                    }

                    // A code page is added only when none is present and the language is exactly
                    // "JA", matched case-sensitively, so "ja" adds nothing.
                    bExists = CheckConfigExists(CODEPAGE, ref rfcConfigParam);
                    if (!bExists)
                    {
                        if (strLanguage == "JA")
                        {
                            rfcConfigParam.Add(CODEPAGE, "8000");
                        }
                    }

                    // ABAP_DEBUG is only ever added, never removed, so turning the flag off does
                    // not clear an existing entry.
                    if (logonWrapObj.ABAPDebug == true)
                    {
                        bExists = CheckConfigExists(ABAP_DEBUG,ref rfcConfigParam);
                        if (!bExists)
                        {
                            rfcConfigParam.Add(ABAP_DEBUG, "true");
                        }
                    }

                    // A trace level of zero or less adds nothing; a positive level is stored as
                    // its decimal string through AddConfigParams.
                    int iTraceLevel = logonWrapObj.TraceLevel;
                    if (iTraceLevel > 0)
                    {
                        AddConfigParams("TRACE", iTraceLevel.ToString(), ref rfcConfigParam);
                    }
                    // These two trace lines are written only on the non-proxy path, where the
                    // message server and instance number are computed.
                    TraceLog.Instance.WriteLog("Logon: RfcConfigParams" + strMessageServer);
                    TraceLog.Instance.WriteLog("Logon: RfcConfigParams" + strInst);
                }
                TraceLog.Instance.WriteLog("Logon: RfcConfigParams" + strUser);
                TraceLog.Instance.WriteLog("Logon: RfcConfigParams" + strClient);
                TraceLog.Instance.WriteLog("Logon: RfcConfigParams" + strLanguage);
                TraceLog.Instance.WriteLog("Logon: RfcConfigParams " + rfcConfigParam?.ToString());
                // GetDestination builds the destination from the merged parameters, and Ping
                // throws if the system cannot be reached or the logon fails, which sends control
                // to the handlers below.
                rfcDestination = SAP.Middleware.Connector.RfcDestinationManager.GetDestination(rfcConfigParam);
                rfcDestination.Ping();
                return rfcDestination;
            }
            catch (SAP.Middleware.Connector.RfcCommunicationException rfcCommException)
            {
                // Each handler shows the exception in the error dialog and returns null, so
                // callers must check for null rather than catch.
                ErrorMessageDialog.DisplayError(rfcCommException);
                return null;
            }
            catch (SAP.Middleware.Connector.RfcLogonException rfcLogException)
            {
                ErrorMessageDialog.DisplayError(rfcLogException);
                return null;
            }
            catch (SAP.Middleware.Connector.RfcAbapBaseException rfcBaseException)
            {
                ErrorMessageDialog.DisplayError(rfcBaseException);
                return null;
            }
            catch (Exception exception)
            {
                // Catches everything else, including a NullReferenceException when a wrapper
                // string that reaches a Length check is null.
                ErrorMessageDialog.DisplayError(exception);
                return null;
            }
        }

        /// <summary>
        /// Connects with the parameters exactly as given, with no merging, and reports any
        /// exception through the dialog before returning null.
        /// </summary>
        public SAP.Middleware.Connector.RfcDestination VerifySilentLogon( ref SAP.Middleware.Connector.RfcConfigParameters rfcConfigParams)
        {
            try
            {
                rfcDestination = SAP.Middleware.Connector.RfcDestinationManager.GetDestination(rfcConfigParams);
                rfcDestination.Ping();
                return rfcDestination;
            }
            catch (Exception exception)
            {
                ErrorMessageDialog.DisplayError(exception);
                return null;
            }
        }
    }// end of Class
}// end of Namespace
