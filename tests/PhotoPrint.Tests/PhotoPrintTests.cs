/*
 * Runs the built program under mono with each argument quoted, splits its standard output into
 * lines and parses each line as JSON to check exit codes and replies. The print tests start a
 * one-shot local HTTP server with a generated JPEG, then check the reported statuses and that no
 * image.jpeg is left in the working directory. The successful print test first asks the program
 * for its A4 paper entry and records CUPS's finished jobs, so a newly finished job can be told
 * apart.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Xunit;

// Runs the photo print command as its user does: the built program started with arguments, its JSON
// read from standard output. Needs cupsd with the cups-pdf queue named PDF.
public class PhotoPrintTests
{
    static readonly string Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PhotoPrint.exe");

    static (int code, string[] lines) Run(string dir, params string[] args)
    {
        // Each argument is wrapped in double quotes with inner quotes backslash-escaped, so a JSON
        // argument such as {"printer_name":"PDF"} reaches the program as one argument with its
        // quotes intact.
        var info = new ProcessStartInfo("mono", "\"" + Exe + "\" " + string.Join(" ", args.Select(a => "\"" + a.Replace("\"", "\\\"") + "\"")))
        {
            UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = dir
        };
        using (var p = Process.Start(info))
        {
            // Standard output is read to the end before WaitForExit, so a child that fills the
            // pipe cannot block while the test waits for it to exit.
            string output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            // Empty entries are dropped, so a trailing newline adds no line and lines[0] is the
            // first JSON reply.
            return (p.ExitCode, output.Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries));
        }
    }

    // Answers one request on 127.0.0.1: a 60x40 JPEG at /photo.jpg, 404 for any other path.
    static HttpListener ServePhoto(int port)
    {
        var stream = new MemoryStream();
        new System.Drawing.Bitmap(60, 40).Save(stream, System.Drawing.Imaging.ImageFormat.Jpeg);
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        listener.Start();
        new Thread(() =>
        {
            // GetContext blocks this thread until a request arrives, and only that one request is
            // answered.
            var context = listener.GetContext();
            if (context.Request.Url.AbsolutePath == "/photo.jpg") context.Response.OutputStream.Write(stream.ToArray(), 0, (int)stream.Length);
            else context.Response.StatusCode = 404;
            context.Response.Close();
        }).Start();
        return listener;
    }

    [Fact]
    public void Printers_ListsThePdfQueue()
    {
        var (code, lines) = Run(Path.GetTempPath(), "printers");
        Assert.Equal(0, code);
        // The first reply line is a JSON array of printer objects, each with a printer_name.
        Assert.Contains(JArray.Parse(lines[0]), p => (string)p["printer_name"] == "PDF");
    }

    [Fact]
    public void Papers_ListsSizesInHundredthsOfAnInch()
    {
        var (code, lines) = Run(Path.GetTempPath(), "papers", "{\"printer_name\":\"PDF\"}");
        Assert.Equal(0, code);
        var letter = JArray.Parse(lines[0]).Single(p => (string)p["paper_name"] == "US Letter");
        // US Letter is 8.5 by 11 inches, so it should be 850 by 1100 in hundredths of an inch.
        Assert.Equal(850, (int)letter["paper_width"]);
        Assert.Equal(1100, (int)letter["paper_height"]);
    }

    [Theory]
    [InlineData("Please input arguments")]
    [InlineData("Please input printer name", "papers")]
    [InlineData("to few or to many argument for printing", "a", "b")]
    public void ArgumentErrors_Give422(string message, params string[] args)
    {
        // The first case passes no extra arguments, so args is empty and mono gets only the
        // program path; every case expects exit code 1 and a 422 reply.
        var (code, lines) = Run(Path.GetTempPath(), args);
        Assert.Equal(1, code);
        var reply = JObject.Parse(lines[0]);
        Assert.Equal(422, (int)reply["code"]);
        Assert.Equal(message, (string)reply["message"]);
    }

    [Fact]
    public void PrintJob_DownloadsThePhotoAndPrintsIt()
    {
        // A fresh directory per run keeps the image.jpeg check from seeing another run's file.
        string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        var listener = ServePhoto(18765);
        string paper = Run(dir, "papers", "{\"printer_name\":\"PDF\"}").lines[0];
        // Formatting.None keeps the A4 entry on one line so it is passed back as a single
        // argument.
        var a4 = JArray.Parse(paper).Single(p => (string)p["paper_name"] == "A4").ToString(Formatting.None);
        string[] jobsBefore = CompletedJobs();

        // The arguments are, in order, the job, the printer and the paper.
        var (code, lines) = Run(dir, "{\"_id\":\"x1\",\"id\":\"42\",\"link\":\"http://127.0.0.1:18765/photo.jpg\",\"filename\":\"photo.jpg\",\"qty\":1}", "{\"printer_name\":\"PDF\"}", a4);
        listener.Stop();

        Assert.Equal(0, code);
        Assert.Equal(new[] { "Printing", "Success" }, lines.Select(l => (string)JObject.Parse(l)["status"]));
        Assert.All(lines, l => Assert.Equal("42", (string)JObject.Parse(l)["id"]));
        Assert.False(File.Exists(Path.Combine(dir, "image.jpeg")));
        // Polls for up to 20 seconds for a finished job id missing from the earlier snapshot.
        Assert.True(SpinWait.SpinUntil(() => CompletedJobs().Except(jobsBefore).Any(), 20000));
    }

    [Theory]
    [InlineData("missing.jpg", "PDF")]
    [InlineData("photo.jpg", "NoSuchPrinter")]
    public void PrintJob_ReportsFailedWhenTheDownloadOrThePrinterFails(string file, string printerName)
    {
        string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        var listener = ServePhoto(18766);
        string paper = "{\"paper_name\":\"A4\",\"paper_width\":826,\"paper_height\":1169}";

        // The first case gets a 404 from the server; the second names an unknown printer.
        var (code, lines) = Run(dir, "{\"id\":\"43\",\"link\":\"http://127.0.0.1:18766/" + file + "\",\"qty\":1}", "{\"printer_name\":\"" + printerName + "\"}", paper);
        listener.Stop();

        // Both failures still end with exit code 0 and report Failed in the reply.
        Assert.Equal(0, code);
        Assert.Equal(new[] { "Printing", "Failed" }, lines.Select(l => (string)JObject.Parse(l)["status"]));
        Assert.False(File.Exists(Path.Combine(dir, "image.jpeg")));
    }

    // The ids of the finished jobs CUPS still lists: it keeps a bounded history, so a new job may push an old one out.
    static string[] CompletedJobs()
    {
        var info = new ProcessStartInfo("lpstat", "-W completed -o PDF") { UseShellExecute = false, RedirectStandardOutput = true };
        using (var p = Process.Start(info))
        {
            // Keeps the first space-separated field of each lpstat line, the job id.
            return p.StandardOutput.ReadToEnd().Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.Split(' ')[0]).ToArray();
        }
    }
}
