/*
 * Declares a logon contract that returns an RfcDestination, plus new-connection and system-message
 * operations.
 */
using SAP.Middleware.Connector;

namespace SAP.LogonControlEx
{
    interface ILogonControl
    {
        RfcDestination Logon(long hWnd, ref RfcConfigParameters rfcConfigParam, bool isSilent);
        bool SetNewConnection();

        void SystemMessages();
    }
} 
