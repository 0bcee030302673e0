/*
 * Tests the scale and receipt jobs of print.Print. The weight a scale reads comes from a per-test
 * file named by SCALE_WEIGHT_FILE, and each printer or drawer command is logged line by line to
 * the file named by SCALE_PRINT_FILE. A test sets a load with Load, runs a job through Call, and
 * then checks the JSON weight reply with Weight or the logged commands with Printed. Printed
 * empties the log, so each check sees only the jobs since the last one. The rongTaNet jobs instead
 * send bytes over TCP to a NetPrinter on loopback, one connection per job. Because the environment
 * variables are process-wide and set in the constructor, tests of this class must not run in
 * parallel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>
    /// The scale and network-printer jobs of print.Print, called as the host calls them (strings, object[]).
    /// The scales run on the pos_ad_dll stand-in (stubs/native/scale_pos_ad.c): the load comes from the file
    /// SCALE_WEIGHT_FILE names, printer calls and drawer openings are logged to SCALE_PRINT_FILE. The stand-in
    /// keeps one process-wide state, so these tests form one collection that never runs in parallel.
    /// </summary>
    [Collection("scale")]
    public class ScaleTests : IDisposable
    {
        /// <summary>
        /// A two-row tag in the JSON-header format of the price tags, with rows split by '\n'; the
        /// image jobs render it.
        /// </summary>
        private const string Tag = "{\"fontSize\":\"12\",\"top\":0.2,\"left\":0.1,\"printtype\":\"text\"}合计 12.00\n{\"fontSize\":\"10\",\"top\":0.8,\"left\":0.1,\"printtype\":\"text\"}谢谢";
        /// <summary>
        /// Each test gets its own directory, so weight and print files never mix between tests.
        /// </summary>
        private readonly string dir;
        private readonly string weightFile;
        private readonly string printFile;
        private readonly print.Print bridge = new print.Print();

        public ScaleTests()
        {
            dir = Path.Combine(Path.GetTempPath(), "scale-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            weightFile = Path.Combine(dir, "weight.txt");
            printFile = Path.Combine(dir, "printed.txt");
            // Set before the first Load, so every job in the test reads and logs through this
            // test's files.
            Environment.SetEnvironmentVariable("SCALE_WEIGHT_FILE", weightFile);
            Environment.SetEnvironmentVariable("SCALE_PRINT_FILE", printFile);
            // Starts each test on an empty scale, so tests that never call Load still get a
            // number.
            Load("0.000");
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("SCALE_WEIGHT_FILE", null);
            Environment.SetEnvironmentVariable("SCALE_PRINT_FILE", null);
            // IOException is ignored so a file still held open does not fail the test; the
            // directory may then stay behind in the temp folder.
            try { Directory.Delete(dir, true); } catch (IOException) { }
        }

        private void Load(string kg)
        {
            // Overwritten rather than appended, so the next read sees only this value.
            File.WriteAllText(weightFile, kg);
        }

        /// <summary>Awaits a reply as the host does; a failed call rethrows the bridge's own exception.</summary>
        private static object Call(Task<object> task)
        {
            try
            {
                // The 60-second bound turns a job that never replies into a failure instead of a
                // hang.
                Assert.True(task.Wait(TimeSpan.FromSeconds(60)), "the bridge did not reply");
            }
            catch (AggregateException e)
            {
                // Rethrows the job's own exception with its original stack. This lets
                // Assert.Throws see FormatException or InvalidCastException rather than
                // AggregateException.
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
            }
            return task.Result;
        }

        /// <summary>Lines the stand-in printer received since the last call, then forgets them.</summary>
        private List<string> Printed()
        {
            List<string> lines = new List<string>();
            // A missing file means nothing was printed since the last read.
            if (File.Exists(printFile))
            {
                lines.AddRange(File.ReadAllLines(printFile));
                // Deleted after reading, so the next call returns only what later jobs log.
                File.Delete(printFile);
            }
            return lines;
        }

        private static void Weight(object reply, double weight, double tare, string flags)
        {
            // The reply is a JSON string. Weight and tare are compared to three decimals, matching
            // loads such as 1.250.
            JObject w = JObject.Parse((string)reply);
            Assert.Equal(weight, (double)w["weight"], 3);
            Assert.Equal(tare, (double)w["tare"], 3);
            // The two flags fold into one string: "Z" for zeroPointFg, "T" for tareFg, "ZT" for
            // both, "" for neither.
            Assert.Equal(flags, ((bool)w["zeroPointFg"] ? "Z" : "") + ((bool)w["tareFg"] ? "T" : ""));
        }

        // ---- jobs ----

        [Fact]
        public void FreshWay_weighs_tares_zeroes_and_prints()
        {
            Load("1.250");
            // The load is 1.250 kg with no tare, so net is 1.25 and no flag is set.
            Weight(Call(bridge.FreshWayOpen1(null)), 1.25, 0, "");
            Assert.Equal(true, Call(bridge.FreshWayTouchTare("")));
            // The touch tare took the whole 1.25 kg, so net reads 0 with the tare flag set.
            Weight(Call(bridge.FreshWayOpen("")), 0, 1.25, "T");
            Assert.Equal(true, Call(bridge.FreshWayClearTare("")));
            Assert.Equal(true, Call(bridge.FreshWayDigitalTare("0.200")));
            // After the tare is cleared and 0.200 entered by hand, net is 1.25 − 0.2 = 1.05.
            Weight(Call(bridge.FreshWayOpen("")), 1.05, 0.2, "T");
            Assert.Equal(true, Call(bridge.FreshWayZeroReset("")));
            // The zero reset took the current load as zero: net 0, tare cleared, zero flag only.
            Weight(Call(bridge.FreshWayOpen("")), 0, 0, "Z");
            Assert.Equal(true, Call(bridge.FreshWayClose(null)));
            Assert.Equal(true, Call(bridge.FreshWayTest("")));

            Assert.Equal(true, Call(bridge.FreshWayOpenCashDrawer("")));
            Assert.Equal(new[] { "DRAWER" }, Printed());
            // Lines are split on '@' and sized by the number before '^'. "12^Total 12.00" logs
            // TEXT 26 and the unsized "Thanks" logs TEXT 24, each followed by a blank TEXT 8 line,
            // then three BEGIN steps and CLOSE.
            Assert.Equal(true, Call(bridge.FreshWayPrintLine("!12^Total 12.00@Thanks")));
            Assert.Equal(new[] { "OPEN", "TEXT 26 Total 12.00", "TEXT 8     ", "TEXT 24 Thanks", "TEXT 8     ", "BEGIN 0", "BEGIN 4", "BEGIN 8", "CLOSE" }, Printed());
            string qr = Path.Combine(dir, "qr.bmp");
            // The arguments are heading, body, code content, and the path where the code bitmap is
            // written; the log must show a 200x200 bitmap from that path.
            Assert.Equal(true, Call(bridge.FreshWayPrintLineAndCode(new object[] { "Total", "12^Scan me", "https://example.invalid/r/1", qr })));
            Assert.Contains("BITMAP 200x200 " + qr, Printed());
            // Renders Tag as an image at width 5.8. The test only checks that a bitmap line
            // without ERROR was logged.
            Assert.Equal(true, Call(bridge.FreshWayPrintImage(new object[] { Tag, "5.8", "true" })));
            Assert.Contains(Printed(), l => l.StartsWith("BITMAP ") && !l.StartsWith("BITMAP ERROR"));
        }

        [Fact]
        public void Digital_weighs_tares_zeroes_and_prints()
        {
            Load("2.000");
            Weight(Call(bridge.digitalOpen("")), 2, 0, "");
            Assert.Equal(true, Call(bridge.digitalTare("")));
            // The touch tare took all 2 kg: net 0, tare 2.
            Weight(Call(bridge.digitalOpen("")), 0, 2, "T");
            Assert.Equal(true, Call(bridge.digitalDigitaTare("0.5")));
            // The entered 0.5 replaces the earlier 2 kg tare without a clear, so net is 2.0 − 0.5
            // = 1.5.
            Weight(Call(bridge.digitalOpen("")), 1.5, 0.5, "T");
            Assert.Equal(true, Call(bridge.digitalReset("")));
            Weight(Call(bridge.digitalOpen("")), 0, 0, "Z");

            Assert.Equal(true, Call(bridge.digitalOpenCashDrawer("")));
            Assert.Equal(new[] { "DRAWER" }, Printed());
            Assert.Equal(true, Call(bridge.digitalPrintLine("!12^Total@5^Tip@Thanks")));
            List<string> lines = Printed();
            // Only the first four and the last two lines are fixed; "12^" logs TEXT 11, "5^" TEXT
            // 9, and unsized text TEXT 10.
            Assert.Equal(new[] { "OPEN", "TEXT 11 Total", "TEXT 9 Tip", "TEXT 10 Thanks" }, lines.GetRange(0, 4));
            Assert.Equal(new[] { "CUT", "CLOSE" }, lines.GetRange(lines.Count - 2, 2));
            string qr = Path.Combine(dir, "qr.bmp");
            // The body has two '@'-separated rows, the second just a space after "12^".
            Assert.Equal(true, Call(bridge.digitalPrintLineAndCode(new object[] { "Total", "12^Scan me@12^ ", "code-1", qr })));
            lines = Printed();
            // Index 0 is OPEN, so the checked lines start at 1: the heading, the bitmap, then the
            // body rows between padding lines.
            Assert.Equal(new[] { "TEXT 10 Total", "BITMAP 200x200 " + qr, "TEXT 10        ", "TEXT 11 Scan me", "TEXT 10        " }, lines.GetRange(1, 5));
            Assert.Equal(true, Call(bridge.digitalImagePrint(new object[] { Tag, "5.8" })));
            Assert.Contains(Printed(), l => l.StartsWith("BITMAP ") && !l.StartsWith("BITMAP ERROR"));
        }

        [Fact]
        public void Aclas_weighs_tares_zeroes_and_prints()
        {
            Load("0.750");
            Weight(Call(bridge.AclasOpen("")), 0.75, 0, "");
            Assert.Equal(true, Call(bridge.AclasTouchTare("")));
            Weight(Call(bridge.AclasOpen("")), 0, 0.75, "T");
            Assert.Equal(true, Call(bridge.AclasDigitalTare("0.250")));
            // The entered 0.250 replaces the 0.75 touch tare, so net is 0.75 − 0.25 = 0.5.
            Weight(Call(bridge.AclasOpen("")), 0.5, 0.25, "T");
            Assert.Equal(true, Call(bridge.AclasZeroReset("")));
            Weight(Call(bridge.AclasOpen("")), 0, 0, "Z");

            Assert.Equal(true, Call(bridge.AclasOpenCashDrawer("")));
            Assert.Equal(new[] { "DRAWER" }, Printed());
            Assert.Equal(true, Call(bridge.AclasPrintLine("!14^Receipt@Apple 0.750kg")));
            List<string> lines = Printed();
            // "!14^Receipt" logs TEXT 13, and the unsized second row logs TEXT 10.
            Assert.Equal(new[] { "OPEN", "TEXT 13 Receipt", "TEXT 10 Apple 0.750kg" }, lines.GetRange(0, 3));
            Assert.Equal(new[] { "CUT", "CLOSE" }, lines.GetRange(lines.Count - 2, 2));
        }

        [Fact]
        public void Zonerich_weighs_tares_zeroes_and_prints()
        {
            Load("3.000");
            Weight(Call(bridge.ZonerichOpen("")), 3, 0, "");
            Assert.Equal(true, Call(bridge.ZonerichTare("")));
            Weight(Call(bridge.ZonerichOpen("")), 0, 3, "T");
            Assert.Equal(true, Call(bridge.ZonerichClearTare("")));
            // Clearing the tare restores the full 3 kg as net with no flags.
            Weight(Call(bridge.ZonerichOpen("")), 3, 0, "");
            Assert.Equal(true, Call(bridge.ZonerichDigitaTare("1")));
            // The entered tare of 1 leaves 3 − 1 = 2 kg net.
            Weight(Call(bridge.ZonerichOpen("")), 2, 1, "T");
            Assert.Equal(true, Call(bridge.ZonerichReset("")));
            Weight(Call(bridge.ZonerichOpen("")), 0, 0, "Z");

            Assert.Equal(true, Call(bridge.ZonerichOpenCashDrawer("")));
            Assert.Equal(new[] { "DRAWER" }, Printed());
            Assert.Equal(true, Call(bridge.ZonerichPrintLine("12^Total")));
            // Index 0 is OPEN, so index 1 is the single text row.
            Assert.Equal("TEXT 11 Total", Printed()[1]);
            string qr = Path.Combine(dir, "qr.bmp");
            Assert.Equal(true, Call(bridge.ZonerichPrintLineAndCode(new object[] { "Total", "Bye", "code-2", qr })));
            Assert.Contains("BITMAP 200x200 " + qr, Printed());
            Assert.Equal(true, Call(bridge.ZonerichImagePrint(new object[] { Tag, "5.8" })));
            Assert.Contains(Printed(), l => l.StartsWith("BITMAP ") && !l.StartsWith("BITMAP ERROR"));
        }

        [Fact]
        public void Hisence_prints_and_opens_the_drawer()
        {
            Assert.Equal(true, Call(bridge.HisenceOpenCashDrawer("")));
            Assert.Equal(new[] { "DRAWER" }, Printed());
            Assert.Equal(true, Call(bridge.HisencePrintLine("!12^Total@Thanks")));
            Assert.Equal(new[] { "OPEN", "TEXT 11 Total", "TEXT 10 Thanks" }, Printed().GetRange(0, 3));
            // Unlike the other LineAndCode jobs, this one takes no bitmap path; the logged bitmap
            // is checked only by its size prefix.
            Assert.Equal(true, Call(bridge.HisencePrintLineAndCode(new object[] { "Total", "Bye", "code-3" })));
            List<string> lines = Printed();
            Assert.StartsWith("BITMAP 200x200 ", lines[2]);
            Assert.Equal("TEXT 10 Bye", lines[4]);
        }

        [Fact]
        public void RongTa_prints_text_and_image_to_the_network_printer_once_per_unique_key()
        {
            using (NetPrinter printer = new NetPrinter())
            {
                string key = "order-" + Guid.NewGuid().ToString("N");
                // The arguments are text, width, host, port, a unique key and a flag. With "true",
                // a key already printed is answered with 666; with "false", it prints again.
                object[] args = { "24^合计 12.00@Thanks", "5.8", "127.0.0.1", printer.Port, key, "true" };
                Assert.Contains("\"code\":200", (string)Call(bridge.rongTaNetPrintText(args)));
                byte[] job = printer.Next();
                Assert.Equal(new byte[] { 0x1B, 0x40, 0x1D, 0x21, 0x11 }, Slice(job, 0, 5));
                // The job must start with these five fixed bytes, followed by the text in GB2312.
                // "合计 12.00\n" is 11 bytes there: 4 for the two Chinese characters, then 1 + 5 +
                // 1.
                Assert.Equal("合计 12.00\n", Encoding.GetEncoding("GB2312").GetString(job, 5, 11));
                // Same key, flag still "true": the job answers 666.
                Assert.Contains("\"code\":666", (string)Call(bridge.rongTaNetPrintText(args)));
                args[5] = "false";
                Assert.Contains("\"code\":200", (string)Call(bridge.rongTaNetPrintText(args)));
                Assert.NotNull(printer.Next());

                // The image job gets its own key, so it is not refused because of the text job's
                // key.
                object[] image = { Tag, "5.8", "127.0.0.1", printer.Port, "img-" + key, "true" };
                Assert.Contains("\"code\":200", (string)Call(bridge.rongTaNetPrint(image)));
                Assert.Equal(new byte[] { 0x1B, 0x40, 0x1D, 0x76, 0x30, 0x00 }, Slice(printer.Next(), 0, 6));
                Call(bridge.rongTaNetPrint(image));
                // The repeated image key must send nothing, so Next returns null after its
                // one-second wait.
                Assert.Null(printer.Next(1000));
            }
        }

        // ---- rules ----

        [Fact]
        public void Weight_reads_report_under_and_over_load_and_unreadable_scales()
        {
            Load("1.000");
            // The zero point is set at 1.000 kg.
            Call(bridge.FreshWayZeroReset(""));
            Load("0.500");
            // 0.500 is below that zero point and reads as flag 1; 20.000 reads as flag 2.
            Assert.Contains("\"underOverFlowFg\":1,", (string)Call(bridge.FreshWayOpen("")));
            Load("20.000");
            Assert.Contains("\"underOverFlowFg\":2,", (string)Call(bridge.FreshWayOpen("")));
            Assert.Contains("\"underOverFlowFg\":1,", (string)Call(bridge.digitalOpen("")));
            Load("scale off");
            // A weight text that is not a number reports -3 instead of throwing.
            Assert.Contains("\"underOverFlowFg\":-3,", (string)Call(bridge.FreshWayOpen("")));
            Load("1.000");
            // Once a number is back, the zero point set earlier still holds: 1.000 reads as 0 with
            // the zero flag.
            Weight(Call(bridge.FreshWayOpen("")), 0, 0, "Z");
        }

        [Fact]
        public void Weight_buffer_decodes_status_bits_and_texts()
        {
            byte[] buffer = new byte[32];
            // Byte 0 holds the status, followed by weight and tare as ASCII text split by a comma.
            // Status 5 through FreshWay must give only the tare flag.
            buffer[0] = 5;
            Encoding.ASCII.GetBytes("  1.250,  0.200").CopyTo(buffer, 1);
            Weight(print.FreshWay.Instance.getWeightData(buffer, 0xF0), 1.25, 0.2, "T");
            // Status 3 through Digital must give only the zero flag, for the same weight and tare
            // text.
            buffer[0] = 3;
            Weight(print.Digital.Instance.getWeightData(buffer, 0xF0), 1.25, 0.2, "Z");
            Encoding.ASCII.GetBytes("   UF  ").CopyTo(buffer, 1);
            // Text that is not a number makes Digital's getWeightData throw FormatException rather
            // than return a flag.
            Assert.Throws<FormatException>(() => print.Digital.Instance.getWeightData(buffer, 0xF0));
        }

        [Fact]
        public void Receipt_lines_need_a_numeric_size_before_the_caret()
        {
            // A size before '^' that is not a number throws FormatException, in a print line and
            // in the heading of a line-and-code job alike.
            Assert.Throws<FormatException>(() => Call(bridge.FreshWayPrintLine("big^Total")));
            Assert.Throws<FormatException>(() => Call(bridge.ZonerichPrintLineAndCode(new object[] { "x^Total", "", "c", Path.Combine(dir, "qr.bmp") })));
            // AclasPrintLine given an object[] instead of a string throws InvalidCastException.
            Assert.Throws<InvalidCastException>(() => Call(bridge.AclasPrintLine(new object[] { "Total" })));
        }

        [Fact]
        public void RongTa_reports_an_unreachable_printer_and_does_not_mark_its_key()
        {
            int port;
            // Port 0 makes the system pick a free port, and stopping right away leaves it with
            // nothing listening, so the job's connection fails.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            object[] args = { "Total", "5.8", "127.0.0.1", port.ToString(), "lost-" + Guid.NewGuid().ToString("N"), "true" };
            Assert.Contains("\"code\":888", (string)Call(bridge.rongTaNetPrintText(args)));
            // The second call also answers 888, not 666: a failed send does not mark the key as
            // printed.
            Assert.Contains("\"code\":888", (string)Call(bridge.rongTaNetPrintText(args)));
        }

        private static byte[] Slice(byte[] data, int start, int length)
        {
            byte[] part = new byte[length];
            Array.Copy(data, start, part, 0, length);
            return part;
        }

        /// <summary>A network receipt printer on 127.0.0.1: each connection's bytes are one job.</summary>
        private sealed class NetPrinter : IDisposable
        {
            /// <summary>
            /// Port 0 lets the system choose a free port; Port reads it back for the job's
            /// arguments.
            /// </summary>
            private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            private readonly BlockingCollection<byte[]> jobs = new BlockingCollection<byte[]>();

            public NetPrinter()
            {
                listener.Start();
                // A single receiver thread accepts one connection at a time and queues what each
                // one sends.
                Thread receiver = new Thread(() =>
                {
                    try
                    {
                        while (true)
                        {
                            using (TcpClient client = listener.AcceptTcpClient())
                            using (MemoryStream job = new MemoryStream())
                            {
                                // CopyTo reads until the client closes its side, so a job is
                                // queued only once the sender has closed the connection.
                                client.GetStream().CopyTo(job);
                                jobs.Add(job.ToArray());
                            }
                        }
                    }
                    catch (SocketException) { }
                    catch (ObjectDisposedException) { }
                });
                // A background thread cannot keep the test process alive while it waits to accept.
                receiver.IsBackground = true;
                receiver.Start();
            }

            public string Port
            {
                get { return ((IPEndPoint)listener.LocalEndpoint).Port.ToString(); }
            }

            /// <summary>The next job, or null when none arrives within the wait.</summary>
            public byte[] Next(int waitMs = 10000)
            {
                byte[] job;
                // The timed TryTake returns null when no job arrives, instead of blocking the
                // test.
                return jobs.TryTake(out job, waitMs) ? job : null;
            }

            public void Dispose()
            {
                listener.Stop();
            }
        }
    }
}
