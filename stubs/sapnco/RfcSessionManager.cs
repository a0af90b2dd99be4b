// Stand-in for the RFC connector (SAP.Middleware.Connector): stateful sessions and the trace folder.
using System;

namespace SAP.Middleware.Connector
{
    public interface ISessionProvider
    {
        string GetCurrentSession();
        string CreateSession();
        void PassivateSession(string sessionID);
        void ActivateSession(string sessionID);
        void DestroySession(string sessionID);
        bool IsAlive(string sessionID);
        bool ChangeEventsSupported();
        void ContextStarted();
        void ContextFinished();
        event RfcSessionManager.SessionChangeHandler SessionChanged;
    }

    // The registered provider hears when a stateful context begins and ends.
    public static class RfcSessionManager
    {
        public delegate void SessionChangeHandler(object sender, EventArgs e);

        private static ISessionProvider provider;

        public static void RegisterSessionProvider(ISessionProvider sessionProvider) { provider = sessionProvider; }

        public static void UnregisterSessionProvider(ISessionProvider sessionProvider)
        {
            if (provider == sessionProvider) provider = null;
        }

        /// <summary>
        /// The destination is ignored: NCo holds the destination's connection for the stateful
        /// context until EndContext, while this stub only notifies the provider.
        /// </summary>
        public static void BeginContext(RfcDestination destination)
        {
            if (provider != null) provider.ContextStarted();
        }

        public static void EndContext(RfcDestination destination)
        {
            if (provider != null) provider.ContextFinished();
        }
    }

    public static class RfcTrace
    {
        public static string TraceDirectory { get; set; }
    }
}
