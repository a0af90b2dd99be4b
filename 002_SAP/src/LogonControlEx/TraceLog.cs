/*
 * Appends time-stamped trace lines to a text file, but only when the WDTLOG_TRACE environment
 * variable parses as a positive integer. The single shared instance works out the file path the
 * first time tracing is found enabled and reuses it afterwards. Each WriteLog call opens the file
 * in append mode, writes one line and closes it again.
 */
using System;
using System.IO;

namespace SAP.LogonControlEx
{
    /// <summary>
    /// Summary description for TraceLog.
    /// </summary>
    public sealed class TraceLog
    {
        const string strWDTLOGTRACE = "WDTLOG_TRACE";
        const string strWDTLOGDIR = "WDTLOG_TRACE_DIR";
        const string strTMPDIR = "TMP";
        string strLogDirPath = "";
        /// <summary>
        /// Once set, this path is cached for the life of the process and the environment variables
        /// are not read again.
        /// </summary>
        string strFilePath = "";
        
        static readonly TraceLog singletonInstance = new TraceLog();

        /// <summary>
        /// Constructor
        /// </summary>
        TraceLog()
        {
           
        }

        public static TraceLog Instance
        {
            get
            {
                return singletonInstance;
            }
        }

        /// <summary>
        /// Check for tracing, if the environment variable WDTLOG_TRACE is 
        /// set > 0 then traces the data specified via the Writelog()
        /// </summary>
        /// <returns>True if a trace file exists, else false</returns>
        private bool TraceFilePathExists()
        {
            // A cached path means tracing stays on even if WDTLOG_TRACE changes later; until then
            // the variable is rechecked on every call.
            if (this.strFilePath.Length > 0)
            {
                return true;
            }

            int nTraceLevel;
            // A missing, non-numeric, zero or negative value disables tracing for this call.
            if (int.TryParse(Environment.GetEnvironmentVariable(strWDTLOGTRACE), out nTraceLevel) && nTraceLevel > 0) // set for tracing
            {
                strLogDirPath = Environment.GetEnvironmentVariable(strWDTLOGDIR);
                // Falls back to the TMP directory when WDTLOG_TRACE_DIR is unset or does not
                // exist.
                if (!Directory.Exists(strLogDirPath))
                {
                    strLogDirPath = Environment.GetEnvironmentVariable(strTMPDIR);
                }
                string strMyFileName;
                DateTime dateTime = DateTime.Now;
                // The parts are not zero-padded; for example, 7 March at 14:05:09.123 gives
                // "Logon_3714_5_9_123".
                strMyFileName = "Logon_" + dateTime.Month.ToString() + dateTime.Day.ToString() + dateTime.Hour.ToString() + "_" + dateTime.Minute.ToString() + "_" + dateTime.Second.ToString() + "_" + dateTime.Millisecond.ToString();
                strMyFileName += ".txt";
                // A backslash is appended so the file name joins onto the directory correctly.
                if (!strLogDirPath.EndsWith("\\"))
                {
                    strLogDirPath += "\\";
                }
                strFilePath = strLogDirPath + strMyFileName;
                return true;
            }
            return false;
        }

        private void OpenTraceFile()
        {

        }

        public void WriteLog(string strValue)
        {
            if (TraceFilePathExists())
            {
                // The file is created if needed and appended to, so lines from earlier calls are
                // kept.
                StreamWriter StreamWObj = new StreamWriter(new FileStream(strFilePath, FileMode.Append, FileAccess.Write));
                try
                {
                    DateTime currentDateTime = DateTime.Now;
                    // Each line starts with minute, second and millisecond without padding, for
                    // example "5:9:123 - " followed by the message.
                    string strDateTime = currentDateTime.Minute.ToString() + ":" + currentDateTime.Second.ToString() + ":" + currentDateTime.Millisecond.ToString() + " - ";
                    strDateTime += strValue;
                    StreamWObj.WriteLine(strDateTime);
                }
                finally
                {
                    if (StreamWObj != null)
                    {
                        StreamWObj.Close();
                    }
                }
            }
        }
    }
}
