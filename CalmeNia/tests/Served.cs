/*
 * Test helpers for the CalmeNia tests. Served picks a free loopback port and starts python3 with
 * that port in its arguments. It then waits until the port accepts connections, and kills the
 * process on Dispose. Updater points at the folder the stores use and offers reset, polling and
 * XML file helpers. Parallel runs are turned off for the assembly because the tests share that one
 * folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml.Serialization;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CalmeNia.Tests
{
    /// <summary>
    /// A python3 server on a free port of 127.0.0.1, such as http.server over a folder of files.
    /// </summary>
    public sealed class Served : IDisposable
    {
        private readonly Process process;
        public readonly string Url;

        public Served(string arguments, string folder)
        {
            // Port 0 lets the OS choose a free port; the listener is stopped so python3 can bind
            // the same port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            Url = $"http://127.0.0.1:{port}/";
            process = Process.Start(new ProcessStartInfo("python3", string.Format(arguments, port)) { WorkingDirectory = folder, UseShellExecute = false });
            // Up to 100 tries 100 ms apart, about 10 s; if the port never answers, the constructor
            // still returns.
            for (int i = 0; i < 100; i++, Thread.Sleep(100))
            {
                try { new TcpClient("127.0.0.1", port).Close(); return; } catch (SocketException) { }
            }
        }

        public static Served Files(string folder) => new Served("-m http.server {0} --bind 127.0.0.1", folder);

        public static Served ProductsService() => new Served("ProductsService.py {0}", AppDomain.CurrentDomain.BaseDirectory);

        public void Dispose()
        {
            process.Kill();
            process.WaitForExit();
        }
    }

    public static class Updater
    {
        public static readonly string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Minetra", "Updater");

        /// <summary>
        /// Empties the Updater folder that every store of the service shares.
        /// </summary>
        public static void Reset()
        {
            if (Directory.Exists(Folder))
                Directory.Delete(Folder, true);
        }

        public static string NewFolder()
        {
            return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
        }

        public static void WaitFor(Func<bool> done)
        {
            // Up to 600 polls 100 ms apart, about a minute; it returns quietly on timeout, so
            // callers must assert afterwards.
            for (int i = 0; i < 600 && !Passes(done); i++)
                Thread.Sleep(100);
        }

        private static bool Passes(Func<bool> done)
        {
            // An exception, such as reading a file not yet written, counts as not done yet.
            try { return done(); } catch (Exception) { return false; }
        }

        /// <summary>
        /// A file's text, read without keeping out a pass that writes it.
        /// </summary>
        public static string Read(string path)
        {
            using (var reader = new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return reader.ReadToEnd();
        }

        public static void Write<T>(string path, T value)
        {
            using (var writer = new StreamWriter(path))
                new XmlSerializer(typeof(T)).Serialize(writer, value);
        }
    }
}
