using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>
    /// The core bridge tests share the CUPS queues, the raw receipt listener and process-wide
    /// settings, so they run one after another.
    /// </summary>
    [CollectionDefinition("Core devices")]
    public class CoreDevicesCollection : ICollectionFixture<RawPrinterListener> { }

    /// <summary>
    /// Stands where the raw receipt printer of the ESCPOS queue (socket://127.0.0.1:9100) would be
    /// and keeps the bytes CUPS delivers to it.
    /// </summary>
    public class RawPrinterListener : IDisposable
    {
        public const string Queue = "ESCPOS";
        /// <summary>
        /// The listener binds the port that the ESCPOS queue's socket URI points to, on the
        /// loopback only.
        /// </summary>
        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 9100);
        private readonly MemoryStream received = new MemoryStream();
        private readonly Thread thread;
        /// <summary>
        /// The flag is volatile because Dispose sets it on another thread than the accept loop that
        /// reads it.
        /// </summary>
        private volatile bool stopping;

        public RawPrinterListener()
        {
            // Epson.cs reads its printer name from this setting once.
            Environment.SetEnvironmentVariable("EPSON_PRINTER", Queue);
            // ReuseAddress lets a new test run bind 9100 again while sockets from an earlier run
            // are still closing.
            listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            listener.Start();
            thread = new Thread(() =>
            {
                while (!stopping)
                {
                    try
                    {
                        // Connections are served one at a time, and each is read until CUPS closes
                        // it. Bytes from all jobs are appended to the same stream.
                        using (TcpClient client = listener.AcceptTcpClient())
                        {
                            byte[] buffer = new byte[65536];
                            int n;
                            NetworkStream stream = client.GetStream();
                            while ((n = stream.Read(buffer, 0, buffer.Length)) > 0)
                            {
                                // The lock keeps a write from interleaving with Clear or with a
                                // snapshot taken by WaitFor.
                                lock (received) { received.Write(buffer, 0, n); }
                            }
                        }
                    }
                    catch (Exception) { }
                }
            });
            // As a background thread, it does not keep the test process alive.
            thread.IsBackground = true;
            thread.Start();
        }

        public void Clear()
        {
            lock (received) { received.SetLength(0); }
        }

        /// <summary>Waits until the bytes received so far satisfy done, or the timeout passes.</summary>
        public byte[] WaitFor(Func<byte[], bool> done, int seconds = 30)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (true)
            {
                byte[] data;
                lock (received) { data = received.ToArray(); }
                // The condition is tested before the timeout, so data that is already complete
                // returns at once. On timeout the current bytes are returned anyway, and the
                // caller's assertion decides.
                if (done(data) || DateTime.Now > end) return data;
                Thread.Sleep(200);
            }
        }

        public void Dispose()
        {
            stopping = true;
            listener.Stop();
        }
    }

    public static class Core
    {
        public static readonly string BaseDir = AppDomain.CurrentDomain.BaseDirectory;

        public static int IndexOf(byte[] data, byte[] part, int start = 0)
        {
            // The search is a plain forward scan that returns -1 when nothing is found or part is
            // longer than what remains. For example, with data {1,2,3,2,3} and part {2,3}, it
            // gives 1 from start 0 and 3 from start 2.
            for (int i = start; i + part.Length <= data.Length; i++)
            {
                int j = 0;
                while (j < part.Length && data[i + j] == part[j]) j++;
                if (j == part.Length) return i;
            }
            return -1;
        }

        /// <summary>Runs the host example (BridgeHost.exe) with extra environment, returns its output.</summary>
        public static string RunHost(string[] environment, params string[] args)
        {
            // Each argument is wrapped in double quotes, and inner quotes are escaped with a
            // backslash. A JSON argument therefore reaches the host as one argument.
            ProcessStartInfo info = new ProcessStartInfo("mono", "\"" + Path.Combine(BaseDir, "BridgeHost.exe") + "\" " + string.Join(" ", args.Select(a => "\"" + a.Replace("\"", "\\\"") + "\"")));
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.RedirectStandardError = true;
            info.WorkingDirectory = BaseDir;
            // Environment entries come in name, value pairs. A trailing name without a value is
            // ignored.
            for (int i = 0; i + 1 < environment.Length; i += 2) info.EnvironmentVariables[environment[i]] = environment[i + 1];
            using (Process p = Process.Start(info))
            {
                string output = p.StandardOutput.ReadToEnd();
                string error = p.StandardError.ReadToEnd();
                p.WaitForExit();
                // A non-zero exit fails the test and shows what the host wrote to standard error.
                Assert.True(p.ExitCode == 0, error);
                return output;
            }
        }

        /// <summary>
        /// Unlike RunHost, this helper does not check the exit code and discards standard error.
        /// Callers get only standard output.
        /// </summary>
        public static string Run(string file, string args)
        {
            ProcessStartInfo info = new ProcessStartInfo(file, args);
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.RedirectStandardError = true;
            using (Process p = Process.Start(info))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.StandardError.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        /// <summary>Waits for a PDF written by cups-pdf since the given time whose text holds token.</summary>
        public static string WaitForPdf(string token, DateTime since, int seconds = 40)
        {
            // cups-pdf output is looked for in the PDF folder under HOME, or under /root when HOME
            // is unset.
            string dir = Path.Combine(Environment.GetEnvironmentVariable("HOME") ?? "/root", "PDF");
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (DateTime.Now < end)
            {
                if (Directory.Exists(dir))
                {
                    // One second of slack keeps a file written in the same second as since from
                    // being missed when timestamps are coarse.
                    foreach (string pdf in Directory.GetFiles(dir, "*.pdf").Where(f => File.GetLastWriteTime(f) >= since.AddSeconds(-1)))
                    {
                        // pdftotext writes the text to standard output ("-"), where the token is
                        // searched for. The method returns null when no such PDF appears before
                        // the timeout.
                        if (Run("pdftotext", "\"" + pdf + "\" -").Contains(token)) return pdf;
                    }
                }
                Thread.Sleep(500);
            }
            return null;
        }

        /// <summary>The ids of the jobs CUPS has completed on a queue.</summary>
        public static string[] CompletedJobs(string queue)
        {
            // lpstat prints one completed job per line, and the id is the first space-separated
            // word. Blank lines are dropped.
            return Run("lpstat", "-W completed -o " + queue).Split('\n').Where(l => l.Trim().Length > 0).Select(l => l.Split(' ')[0]).ToArray();
        }
    }
}
