/*
 * Appends timestamped lines to one log file per name under the common application data folder; a
 * single lock serializes every writer.
 */
using System;
using System.IO;

namespace CalmeNia.Classes.Logs
{
    /// <summary>
    /// Text logs under the Updater folder, one file a name.
    /// </summary>
    public static class FileLog
    {
        private static readonly object lockObject = new object();

        public static void Save(string message)
        {
            // Unnamed messages go to GaltaRelService.log.
            Save(message, "GaltaRelService");
        }

        public static void Save(string message, string name)
        {
            var wPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Minetra", "Updater", "Logs");

            lock (lockObject)
            {
                if (!Directory.Exists(wPath))
                    Directory.CreateDirectory(wPath);

                // Each entry is one line: local time to the second, a space, then the message.
                File.AppendAllText(Path.Combine(wPath, name + ".log"), $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {message}{Environment.NewLine}");
            }
        }
    }
}
