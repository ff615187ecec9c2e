/*
 * Writes messages to the Windows event log, with the service name as source.
 */
using System.Diagnostics;

namespace CalmeNia.Classes.Logs
{
    public static class EventLogs
    {
        public static void Save(string message, EventLogEntryType type)
        {
            EventLog.WriteEntry(GlobalProperties.ServiceName, message, type);
        }
    }
}
