/*
 * Drives the price-tag and label jobs of print.Print with tag strings in the host's format and
 * checks what comes out. Output is checked in three ways: PDFs found through Core.WaitForPdf, raw
 * bytes caught by the injected RawPrinterListener, or the text TscOutput captures. Records in a
 * job are split on '#', or on '~' for PrintBYPriceTag, and their fields on '@' and '$'. Several
 * tests mix in records of the wrong shape and assert that nothing of them prints. Names are built
 * from a fresh Id, so output left by other tests or earlier runs cannot match.
 */
using System;
using System.Linq;
using System.Text;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>Price tag and label jobs: how the host's text is split into tags and laid out.</summary>
    [Collection("Core devices")]
    public class CoreTagTests
    {
        /// <summary>
        /// Injected by xUnit and shared across the "Core devices" collection; it collects the raw
        /// jobs sent to RawPrinterListener.Queue.
        /// </summary>
        private readonly RawPrinterListener printer;

        public CoreTagTests(RawPrinterListener printer)
        {
            this.printer = printer;
            // xUnit builds a new instance for every test, so clearing here keeps an earlier test's
            // bytes from satisfying a later WaitFor predicate.
            printer.Clear();
        }

        private static string Id()
        {
            // Eight upper-case hex characters from a new GUID: short enough for a tag, distinct
            // enough to find this test's output among others'.
            return Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper();
        }

        /// <summary>Runs print with the TSC library writing to a file of its own (TSCLIB_OUTPUT); returns what it wrote.</summary>
        private static string TscOutput(Action print)
        {
            // Each call gets its own temp file, so captured text never mixes between tests.
            string path = System.IO.Path.GetTempFileName();
            Environment.SetEnvironmentVariable("TSCLIB_OUTPUT", path);
            try
            {
                print();
                return System.IO.File.ReadAllText(path);
            }
            finally
            {
                // The variable is process-wide; clearing it lets later jobs go to the real queue
                // instead of the capture file.
                Environment.SetEnvironmentVariable("TSCLIB_OUTPUT", null);
            }
        }

        [Fact]
        public void PrintPriceTag_PrintsOnlyTheTagsOfTwoFields()
        {
            string id = Id();
            DateTime since = DateTime.Now;

            // Three '#'-terminated records: A and C have one '$' (name and price), while B has
            // two, and B is the one expected not to print.
            object reply = new print.Print().PrintPriceTag(new object[] { 60, 40, "A" + id + "$1.50#B" + id + "$x$y#C" + id + "$3.00#" }).Result;

            Assert.Equal(true, reply);
            Assert.NotNull(Core.WaitForPdf("A" + id, since));
            Assert.NotNull(Core.WaitForPdf("C" + id, since));
            Assert.Null(Core.WaitForPdf("B" + id, since, 1));
        }

        [Fact]
        public void PrintTSCPriceTag_SendsEachTagWithAnAtSignToTheNamedPrinterLaidOutInDots()
        {
            // Cleared in case another test left TSCLIB_OUTPUT set, which would divert this job
            // away from the queue the listener watches.
            Environment.SetEnvironmentVariable("TSCLIB_OUTPUT", null);
            string id = Id();
            string tag = "{\"fontSize\":\"10\",\"top\":0.2,\"left\":0.1,\"printtype\":\"text\"}T" + id
                + "@{\"fontSize\":\"8\",\"top\":0.6,\"left\":0.1,\"printtype\":\"barcode\"}条码$6901234567892";

            // The middle record has no '@' and no layout header; the two real tags around it
            // should give exactly two PRINT commands.
            object reply = new print.Print().PrintTSCPriceTag(new object[] { RawPrinterListener.Queue, tag + "#no tag here#" + tag, 60, 40 }).Result;

            Assert.Equal(true, reply);
            // Splitting on "PRINT 1,1" gives three pieces once both tags have arrived, so the
            // asserts never run on a half-received job.
            string text = Encoding.UTF8.GetString(printer.WaitFor(d => Encoding.UTF8.GetString(d).Split(new[] { "PRINT 1,1" }, StringSplitOptions.None).Length == 3));
            Assert.Equal(2, text.Split(new[] { "PRINT 1,1" }, StringSplitOptions.None).Length - 1);
            Assert.Contains("SIZE 60 mm, 40 mm\r\n", text);
            // top 0.2 -> 20 dots, left 0.1 -> 10 + 30 dots, type height fontSize * 3 dots
            Assert.Contains("WINDOWSFONT 40,20,30,0,0,0,\"ARIAL\",\"T" + id + "\"", text);
            // the barcode goes 30 dots further right, its digits are the text after '$'
            Assert.Contains("BARCODE 70,60,\"EAN13\",50,1,0,2,2,\"6901234567892\"", text);
            Assert.DoesNotContain("no tag here", text);
        }

        [Fact]
        public void PrintTSCPriceTag_PrintsTheTextRowsAfterAQrRowAndClosesItsQuote()
        {
            string id = Id();
            string tag = "{\"fontSize\":\"8\",\"top\":0.2,\"left\":2.5,\"printtype\":\"qrbarcode\"}码$https://example.com/p/" + id
                + "@{\"fontSize\":\"10\",\"top\":0.6,\"left\":0.1,\"printtype\":\"text\"}T" + id;

            string text = TscOutput(() => Assert.Equal(true, new print.Print().PrintTSCPriceTag(new object[] { "TSC", tag, 60, 40 }).Result));

            // Positions are 100 dots per unit, plus 30 on x. The text row at left 0.1, top 0.6
            // lands at 40,60, and the QR row at left 2.5, top 0.2 lands at 280,20. The QR content
            // must end in a closing quote and a newline.
            Assert.Contains("WINDOWSFONT 40,60,30,0,0,0,\"ARIAL\",\"T" + id + "\"", text);
            // TSPL: QRCODE x,y,ECC level,cell width,mode,rotation,model,mask,"content"
            Assert.Contains("QRCODE 280,20,L,5,A,0,M1,S3,\"https://example.com/p/" + id + "\"\n", text);
        }

        [Fact]
        public void TSCPriceTagPrinterPrint_ClosesTheQuotedContentOfTheQrCode()
        {
            string id = Id();

            // The fourth argument carries the QR content up to '@'; the trailing "@x" must not
            // leak into the quoted string.
            string text = TscOutput(() => Assert.True(new print.TSCPriceTagPrinter().Print("TSC", "!A" + id, "", "https://example.com/p/" + id + "@x")));

            Assert.Contains("QRCODE 570,50,L,5,A,0,M1,S3,\"https://example.com/p/" + id + "\"\n", text);
        }

        [Fact]
        public void XprinterPrintImage_AfterAWinposPrintImageStillRendersAtEightyDotsPerCentimetre()
        {
            Environment.SetEnvironmentVariable("WPT980_PRINTER", "WPT980");
            string message = "{\"fontSize\":\"10\",\"top\":1,\"left\":0.5,\"printtype\":\"text\"}小票";
            // Runs first so that any layout state it leaves behind would show up in the width of
            // the next job.
            new print.Print().winposPrintImage(new object[] { message, "5.8" }).Wait();

            new print.Print().xprinterPrintImage(new object[] { message, "5.8", RawPrinterListener.Queue }).Wait();

            // Waits until this four-byte sequence appears in the captured data; bytes 6 and 7 are
            // then read as a little-endian row width.
            byte[] data = printer.WaitFor(d => Core.IndexOf(d, new byte[] { 0x1D, 0x56, 0x42, 0x00 }) >= 0);
            // 5.8 cm at 80 dots per cm: 464 dots, 58 bytes a row, whichever printer printed before
            Assert.Equal(58, data[6] + 256 * data[7]);
        }

        [Fact]
        public void PrintLabelPriceTag_PrintsOnlyTheLabelsOfThreeFields()
        {
            string id = Id();
            DateTime since = DateTime.Now;
            // Split on '$', this label has three fields, and it is expected to print. The second
            // record, "!M"+id+"$x", has two fields and is not.
            string label = "!L" + id + "!*5.00@!产地!山东$6901234567892@a@b$https://example.com/p/1";

            object reply = new print.Print().PrintLabelPriceTag(new object[] { "PDF", label + "#!M" + id + "$x" }).Result;

            Assert.Equal(true, reply);
            string pdf = Core.WaitForPdf("L" + id, since);
            Assert.NotNull(pdf);
            // pdftotext extracts the PDF's text, so the price from the first field can be found in
            // it.
            Assert.Contains("5.00", Core.Run("pdftotext", "\"" + pdf + "\" -"));
            Assert.Null(Core.WaitForPdf("M" + id, since, 1));
        }

        [Fact]
        public void PrintBYPriceTag_PrintsEachTildeSeparatedTagWithAnAtSign()
        {
            string id = Id();
            DateTime since = DateTime.Now;
            Func<string, string> tag = name => "{\"fontSize\":\"10\",\"top\":0.2,\"left\":0.1,\"printtype\":\"text\"}" + name
                + "@{\"fontSize\":\"8\",\"top\":0.2,\"left\":2.5,\"printtype\":\"qrbarcode\"}码$https://example.com/p/1";

            // The job is split on '~'. The two records built by tag contain '@' and must each give
            // a PDF; "Z"+id has none.
            object reply = new print.Print().PrintBYPriceTag(new object[] { "PDF", tag("X" + id) + "~" + tag("Y" + id) + "~Z" + id, 60, 40 }).Result;

            Assert.Equal(true, reply);
            Assert.NotNull(Core.WaitForPdf("X" + id, since));
            Assert.NotNull(Core.WaitForPdf("Y" + id, since));
        }
    }
}
