/*
 * Each test calls one job of print.Print, either in this process or through the BridgeHost.exe
 * example, and checks the reply and the bytes that reach a device. Replies are either JSON with a
 * code, where 200 goes with a printed job and 888 with a failure, or a plain boolean. Receipt jobs
 * go through CUPS to the ESCPOS queue and are read back from the shared RawPrinterListener. Other
 * jobs are checked through a temp file, a socat pseudo-terminal or the CUPS list of completed
 * jobs. As the assertions show, receipt text is written as size^text, with @ between lines and
 * each ! printed as a space.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>Line, serial and receipt printer jobs of print.Print, called as the host calls them.</summary>
    [Collection("Core devices")]
    public class CorePrinterTests
    {
        private static readonly Encoding GB = Encoding.GetEncoding("GB2312");
        /// <summary>
        /// The cut command bytes. Several tests wait for them as the sign that a whole receipt job
        /// has arrived.
        /// </summary>
        private static readonly byte[] CUT = { 0x1D, 0x56, 0x42, 0x00 };
        private readonly RawPrinterListener printer;

        /// <summary>
        /// xUnit injects the collection fixture and builds a new instance for every test, so Clear
        /// runs before each test. Each test then sees only the bytes its own jobs send.
        /// </summary>
        public CorePrinterTests(RawPrinterListener printer)
        {
            this.printer = printer;
            printer.Clear();
        }

        private static int Code(object reply)
        {
            // Parses a JSON reply such as {"code":200} and returns the code. A reply that is not a
            // string fails at the cast.
            return (int)JObject.Parse((string)reply)["code"];
        }

        private static int Count(byte[] data, byte[] part)
        {
            int count = 0;
            // The search restarts one byte after each hit, so overlapping matches also count. For
            // example, {1,1} occurs twice in {1,1,1}.
            for (int i = Core.IndexOf(data, part); i >= 0; i = Core.IndexOf(data, part, i + 1)) count++;
            return count;
        }

        [Fact]
        public void PrintStr_WritesTheLineFramedByBlankLinesToLpt1InGb2312()
        {
            string path = Path.GetTempFileName();
            // The bridge is expected to write to the path held in the LPT1 setting, so the
            // "printer" is a temp file whose bytes can be compared exactly.
            Environment.SetEnvironmentVariable("LPT1", path);

            object reply = new print.Print().PrintStr("价签 LPT1").Result;

            Assert.Equal(true, reply);
            // The line is framed as a newline, the text, then two newlines, all in GB2312.
            Assert.Equal(GB.GetBytes("\n价签 LPT1\n\n"), File.ReadAllBytes(path));
        }

        [Fact]
        public void PrintSerialStr_SendsTheCodePageCommandAndTheGb2312Text()
        {
            string dir = Path.Combine(Path.GetTempPath(), "serial-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string port = Path.Combine(dir, "ttyPrinter"), received = Path.Combine(dir, "received");
            // socat holds the pseudo-terminal the printer would be behind and keeps what arrives.
            using (Process socat = Process.Start(new ProcessStartInfo("socat", "-u PTY,raw,echo=0,link=" + port + " CREATE:" + received) { UseShellExecute = false }))
            {
                try
                {
                    // The test polls up to 5 seconds (50 × 100 ms) for socat to create the link,
                    // because the host cannot open the port before it exists.
                    for (int i = 0; i < 50 && !File.Exists(port); i++) Thread.Sleep(100);
                    // The JSON arguments are the text, the port, 9600 baud, no parity, one stop
                    // bit and 8 data bits.
                    string output = Core.RunHost(new[] { "LD_PRELOAD", Path.Combine(Core.BaseDir, "libprintstubs.so") },
                        "PrintSerialStr", "[\"串口 test\",\"" + port + "\",9600,\"None\",\"One\",8]");

                    Assert.Equal("true", output.Trim());
                    byte[] expected = new byte[] { 0x1B, 0x74, 0x20 }.Concat(GB.GetBytes("\n串口 test\n\n")).ToArray();
                    // Bytes reach the received file asynchronously, so the test waits up to 5
                    // seconds for at least the expected length before comparing.
                    for (int i = 0; i < 50 && (!File.Exists(received) || new FileInfo(received).Length < expected.Length); i++) Thread.Sleep(100);
                    Assert.Equal(expected, File.ReadAllBytes(received));
                }
                finally
                {
                    // socat keeps running on its own, so it is killed even when an assertion
                    // fails.
                    socat.Kill();
                }
            }
        }

        [Fact]
        public void EpsonPrintLine_PrintsOnceForAUniqueCodeAndAgainWithoutTheGuard()
        {
            // A fresh code per run keeps the duplicate guard from matching a code printed in
            // another test or an earlier run.
            string code = "ORDER-" + Guid.NewGuid().ToString("N");
            byte[] line = GB.GetBytes("收银 " + code);
            print.Print bridge = new print.Print();

            Assert.Equal(200, Code(bridge.EpsonPrintLine(new object[] { "24^收银!" + code + "@10^苹果!!1!!5.00", code, true }).Result));
            // This is the same code with the guard set (third argument true), so this call must
            // not print again, although it still replies 200.
            Assert.Equal(200, Code(bridge.EpsonPrintLine(new object[] { "24^收银!" + code, code, true }).Result));
            byte[] data = printer.WaitFor(d => Count(d, CUT) >= 1);
            // The test waits for the first receipt, then gives any second job three seconds to
            // arrive. A timeout of 0 then returns the current bytes after at most one 200 ms
            // pause.
            Thread.Sleep(3000);
            data = printer.WaitFor(d => false, 0);

            // Exactly one copy of the line means the guarded repeat was skipped.
            Assert.Equal(1, Count(data, line));
            // size 24 prints at double width and height (GS ! 0x11); the rest at normal size
            Assert.True(Core.IndexOf(data, new byte[] { 0x1D, 0x21, 0x11 }.Concat(line).ToArray()) > 0);
            Assert.True(Core.IndexOf(data, new byte[] { 0x1D, 0x21, 0x00 }.Concat(GB.GetBytes("苹果  1  5.00\n")).ToArray()) > 0);

            // With the guard off (false), the same code prints a second time.
            Assert.Equal(200, Code(bridge.EpsonPrintLine(new object[] { "24^收银!" + code, code, false }).Result));
            data = printer.WaitFor(d => Count(d, line) == 2);
            Assert.Equal(2, Count(data, line));
        }

        [Fact]
        public void EpsonPrintLine_RepliesFailureWhenTheArgumentsOrALineCannotBeRead()
        {
            print.Print bridge = new print.Print();

            // A single argument, with no code and no guard flag, is rejected.
            Assert.Equal(888, Code(bridge.EpsonPrintLine(new object[] { "24^收银" }).Result));
            // A size that is not a number makes the line unreadable, so the call fails.
            Assert.Equal(888, Code(bridge.EpsonPrintLine(new object[] { "x^收银", "ORDER-" + Guid.NewGuid().ToString("N"), false }).Result));
        }

        [Fact]
        public void EpsonPrintLine_PrintsAUniqueCodeWhoseFirstPrintFailed()
        {
            string code = "ORDER-" + Guid.NewGuid().ToString("N");
            byte[] line = GB.GetBytes("收银 " + code);
            print.Print bridge = new print.Print();

            // The failed first call must not mark the code as printed. Otherwise the second, valid
            // call would be skipped.
            Assert.Equal(888, Code(bridge.EpsonPrintLine(new object[] { "x^收银 " + code, code, true }).Result));
            Assert.Equal(200, Code(bridge.EpsonPrintLine(new object[] { "24^收银 " + code, code, true }).Result));
            Assert.Equal(1, Count(printer.WaitFor(d => Count(d, line) >= 1), line));
        }

        [Fact]
        public void EpsonPrintLineAndEpsonPrintLineAndCode_ReplyFailureWhenThePrinterIsMissing()
        {
            // The host runs both calls in one process and prints one reply per line, in call
            // order. EPSON_PRINTER names a queue that does not exist.
            string output = Core.RunHost(new[] { "EPSON_PRINTER", "NO_SUCH_EPSON" }, "EpsonPrintLine", "[\"24^收银\",\"ORDER-1\",false]",
                "EpsonPrintLineAndCode", "[\"14^欢迎\",\"10^谢谢\",\"C\",\"/tmp/code.png\",\"K-1\",false]");

            string[] replies = output.Trim().Split('\n');
            Assert.Equal(888, Code(replies[0]));
            Assert.Equal(888, Code(replies[1]));
        }

        [Fact]
        public void EpsonPrintLineAndCode_StopsWaitingWhenThePrinterIsStopped()
        {
            // A queue of its own, stopped as CUPS stops a printer that cannot go on (out of paper, off line).
            string queue = "EPSON_STOPPED_" + Process.GetCurrentProcess().Id;
            // The -v option points the queue at port 9 on the loopback, and cupsdisable stops it.
            // A job sent there can therefore never finish.
            Core.Run("lpadmin", "-p " + queue + " -E -v socket://127.0.0.1:9");
            Core.Run("cupsdisable", queue);
            try
            {
                // The host runs on a worker task so that a bridge waiting forever makes the test
                // fail after 60 seconds instead of hanging.
                Task<string> run = Task.Run(() => Core.RunHost(new[] { "EPSON_PRINTER", queue }, "EpsonPrintLineAndCode", "[\"14^欢迎\",\"10^谢谢\",\"C\",\"/tmp/code.png\",\"K-1\",false]"));

                Assert.True(run.Wait(TimeSpan.FromSeconds(60)), "the bridge did not reply");
                Assert.Equal(888, Code(run.Result.Trim()));
            }
            finally
            {
                // with the queue gone a host still waiting sees no unfinished job and ends
                Core.Run("cancel", "-a " + queue);
                Core.Run("lpadmin", "-x " + queue);
            }
        }

        [Fact]
        public void EpsonPrintLineAndCode_PrintsThePageWithTheCodeImage()
        {
            // A 100×100 bitmap with a black square stands in for the code image that the job
            // places on the page.
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".bmp");
            using (Bitmap image = new Bitmap(100, 100))
            {
                using (Graphics g = Graphics.FromImage(image)) g.FillRectangle(Brushes.Black, 10, 10, 80, 80);
                image.Save(path, ImageFormat.Bmp);
            }

            object reply = new print.Print().EpsonPrintLineAndCode(new object[] { "14^欢迎光临@10^苹果!!1!!5.00", "10^谢谢惠顾", "CODE", path, "K-" + Guid.NewGuid(), true }).Result;

            Assert.Equal(200, Code(reply));
            byte[] data = printer.WaitFor(d => d.Length > 1000);
            string head = Encoding.ASCII.GetString(data.Take(4).ToArray());
            // The job reaches the raw listener as a rendered page, so it begins with a PostScript
            // or PDF header rather than receipt commands.
            Assert.True(head == "%!PS" || head == "%PDF", head);
        }

        [Fact]
        public void EpsonPrintLineAndCodeAPP_WritesTheQrCodeAndPrintsThePage()
        {
            // The file does not exist beforehand. Its existence afterwards shows that the call
            // wrote the QR code image there.
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".bmp");

            object reply = new print.Print().EpsonPrintLineAndCodeAPP(new object[] { "14^APP小票", "10^再见", "https://example.com/q?id=1", path }).Result;

            // This job replies with a plain boolean rather than a JSON code.
            Assert.Equal(true, reply);
            Assert.True(File.Exists(path));
            Assert.True(printer.WaitFor(d => d.Length > 1000).Length > 1000);
        }

        [Fact]
        public void EpsonPrintImage_RepliesSuccessAsJson()
        {
            Assert.Equal(200, Code(new print.Print().EpsonPrintImage(new object[] { "x", "5.8" }).Result));
        }

        [Fact]
        public void ESCPrintLineAndCodeAndOpenCashDrawer_SendRawCommandsToTheDefaultPrinter()
        {
            // the default printer is chosen through CUPS' PRINTER setting for the host process
            string output = Core.RunHost(new[] { "PRINTER", RawPrinterListener.Queue }, "ESCPrintLineAndCode", "[\"10^ESC 小票\",\"x\"]", "ESCOpenCashDrawer", "");

            string[] replies = output.Trim().Split('\n');
            Assert.Equal(200, Code(replies[0]));
            Assert.Equal("true", replies[1].Trim());
            // The expected text starts with a printer reset (ESC @) and a size selection, followed
            // by the GB2312 line.
            byte[] expectedText = new byte[] { 0x1B, 0x40, 0x1D, 0x21, 0x00 }.Concat(GB.GetBytes("ESC 小票\n")).ToArray();
            byte[] kick = { 0x1B, 0x40, 0x1B, 0x70, 0x00, 0x19, 0xFA };
            // The two calls are separate CUPS jobs and arrive asynchronously, so the test waits
            // until both the drawer command and the receipt's cut have been received.
            byte[] data = printer.WaitFor(d => Core.IndexOf(d, kick) >= 0 && Core.IndexOf(d, CUT) >= 0);
            Assert.True(Core.IndexOf(data, expectedText) >= 0);
            Assert.True(Core.IndexOf(data, kick) >= 0);
        }

        [Fact]
        public void XprinterPrintImage_SendsTheRenderedReceiptAsARasterImage()
        {
            string message = "{\"fontSize\":\"10\",\"top\":1,\"left\":0.5,\"printtype\":\"text\"}芯烨小票\n{\"fontSize\":\"8\",\"top\":2,\"left\":0.5,\"printtype\":\"text\"}合计 12.00\n{\"fontSize\":\"8\",\"top\":3,\"left\":0.5,\"printtype\":\"barcode\"}条码$6901234567892";

            object reply = new print.Print().xprinterPrintImage(new object[] { message, "5.8", RawPrinterListener.Queue }).Result;

            Assert.Equal(200, Code(reply));
            byte[] data = printer.WaitFor(d => Core.IndexOf(d, CUT) >= 0);
            int raster = Core.IndexOf(data, new byte[] { 0x1B, 0x40, 0x1D, 0x76, 0x30, 0x00 });
            // The raster command must be the very first bytes of the job, with nothing sent before
            // the image.
            Assert.Equal(0, raster);
            // 5.8 cm at 80 dots per cm: 464 dots, 58 bytes a row; some rows hold black dots
            Assert.Equal(58, data[6] + 256 * data[7]);
            // The width and the row count are 16-bit values, each read as low byte + 256 × high
            // byte, and they follow the six command bytes.
            int rows = data[8] + 256 * data[9];
            Assert.Contains(data.Skip(10).Take(58 * rows), b => b != 0);
        }

        [Fact]
        public void WinposPrintImage_PrintsOnTheWpt980Printer()
        {
            Environment.SetEnvironmentVariable("WPT980_PRINTER", "WPT980");
            // Completed job ids are taken before the call, so only the job this test adds is
            // counted.
            string[] before = Core.CompletedJobs("WPT980");
            string message = "{\"fontSize\":\"10\",\"top\":1,\"left\":0.5,\"printtype\":\"text\"}维戈小票\n{\"fontSize\":\"8\",\"top\":2,\"left\":0.5,\"printtype\":\"text\"}合计 8.00\n{\"fontSize\":\"8\",\"top\":3,\"left\":0.5,\"printtype\":\"barcode\"}条码$6901234567892";

            object reply = new print.Print().winposPrintImage(new object[] { message, "5.8" }).Result;

            Assert.Equal(200, Code(reply));
            string[] after = before;
            // The test polls up to 30 seconds (60 × 500 ms) for a new completed id. The assertion
            // then requires exactly one.
            for (int i = 0; i < 60 && !after.Except(before).Any(); i++)
            {
                Thread.Sleep(500);
                after = Core.CompletedJobs("WPT980");
            }
            Assert.Single(after.Except(before));
        }
    }
}
