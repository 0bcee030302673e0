/*
 * Parses the command-line arguments and runs one of three jobs: listing installed printers,
 * listing one printer's paper sizes, or printing a photo. Every outcome is written to standard
 * output as one JSON line. Argument errors produce a ResponseJSON with code 422, and print jobs
 * echo their PrintData with a status and a timestamp. Printing deserializes three JSON arguments
 * and downloads the photo to image.jpeg in the working directory. The photo is drawn inside the
 * PrintPage handler, which then deletes that file.
 */
using System.Drawing.Printing;
using System.Net;
using Newtonsoft.Json;
public class Program
{
    /// <summary>
    /// Each branch ends with Environment.Exit, so a later check runs only when no earlier one
    /// matched. A print job needs exactly three JSON arguments, in this order: PrintData,
    /// PrinterJSON and PapersJSON.
    /// </summary>
    public static async Task Main(string[] args)
    {
        if (args.Length == 0){
            DataResponse(422,null, "Please input arguments");
            Environment.Exit(1);
        }

        if(args[0] == "printers")
        {
            ListPrinter();
            Environment.Exit(0);
        }

        if(args[0] == "papers"){
            if(args.Length == 1)
            {
                DataResponse(422, null, "Please input printer name");
                Environment.Exit(1);
            }
            ListPapers(args[1]);
            Environment.Exit(0);
        }

        if (args.Length < 3 || args.Length > 3)
        {
            DataResponse(422, null, "to few or to many argument for printing");
            Environment.Exit(1);
        }

        PrintData printData = JsonConvert.DeserializeObject<PrintData>(args[0])!;
        PrinterJSON printer = JsonConvert.DeserializeObject<PrinterJSON>(args[1])!;
        PapersJSON paper = JsonConvert.DeserializeObject<PapersJSON>(args[2])!;

        // Reports Printing before the download starts, and PrintFile (or the catch below) later reports
        // Success or Failed on the same object.
        ReturnJson(printData, "Printing");

        try
        {
            await PrintFile(printData, printer, paper);
        }
        catch (Exception)
        {
            // A link that cannot be downloaded, or a printer that is not installed or refuses the
            // job, reports Failed and leaves no downloaded photo behind.
            File.Delete("image.jpeg");
            ReturnJson(printData, "Failed");
        }
        Environment.Exit(0);
    }

    private static void ListPrinter()
    {
        var printers = new List<PrinterJSON>();
        foreach (string printerName in PrinterSettings.InstalledPrinters)
        {
            PrinterJSON printer = new PrinterJSON();
            printer.printer_name = printerName;
            printers.Add(printer);
        }

        string jsonvalue = JsonConvert.SerializeObject(printers);

        Console.WriteLine(jsonvalue);
    }

    public static void ListPapers(string printerJson)
    {
        // printerJson is a PrinterJSON object serialized as JSON, not a bare printer name.
        PrinterJSON printerObject = JsonConvert.DeserializeObject<PrinterJSON>(printerJson)!;
        PrintDocument printDocument = new PrintDocument();
        printDocument.PrinterSettings.PrinterName = printerObject.printer_name;

        var papers = new List<PapersJSON>();
        foreach(PaperSize paper in printDocument.PrinterSettings.PaperSizes)
        {
            PapersJSON paperJSON = new PapersJSON();
            paperJSON.paper_name = paper.PaperName;
            // Width and height are in hundredths of an inch, as PaperSize reports them, and a
            // print job passes them back unchanged as its third argument.
            paperJSON.paper_width = paper.Width;
            paperJSON.paper_height = paper.Height;

            papers.Add(paperJSON);
        }

        string jsonvalue = JsonConvert.SerializeObject(papers);

        Console.WriteLine(jsonvalue);
    }

    private static async Task PrintFile(PrintData printData, PrinterJSON printer, PapersJSON paper)
    {
        using (WebClient client = new WebClient())
        {
            client.DownloadFile(printData.link, "image.jpeg");
        }

        if (!File.Exists("image.jpeg"))
        {
            ReturnJson(printData,"Failed");
            return;
        }

        PrintDocument printDocument = new PrintDocument();

        // Builds a new PaperSize from the caller's values, so passing back an entry from
        // ListPapers reproduces that size.
        printDocument.DefaultPageSettings.PaperSize = new PaperSize(paper.paper_name, paper.paper_width, paper.paper_height);
        printDocument.PrinterSettings.PrinterName = printer.printer_name;
        printDocument.PrintPage += new PrintPageEventHandler((s, e) =>
        {
            System.Drawing.Image image = System.Drawing.Image.FromFile("image.jpeg");
            
            // Both flags are true when width exceeds height. For example, a 3000x2000 photo on a
            // 400x600 page sets the image flag true and the paper flag false, so the image is
            // turned to 2000x3000 before drawing.
            bool IsLandscapeImage = image.Width > image.Height;
            bool IsLandscapePaper = e.PageBounds.Width > e.PageBounds.Height;
            int PrintWidth = e.PageBounds.Width;
            int PrintHeight = e.PageBounds.Height;

            if (IsLandscapePaper)
            {
                e.PageSettings.Landscape = true;
            }

            // rotate the image when its orientation differs from the paper
            if ((IsLandscapeImage && !IsLandscapePaper) || (!IsLandscapeImage && IsLandscapePaper))
            {
                image.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone);
            }
            
            // Stretches the image to exactly PrintWidth by PrintHeight without keeping its aspect
            // ratio. The image is then disposed, which releases the file before it is deleted.
            e.Graphics!.DrawImage(image,0,0, PrintWidth, PrintHeight);
            image.Dispose();
            File.Delete("image.jpeg");
        });
        // Copies takes a short, which matches the type of qty.
        printDocument.PrinterSettings.Copies = printData.qty;
        printDocument.Print();

        ReturnJson(printData, "Success");
    }

    public static void ReturnJson(PrintData printData, string status)
    {
        var now = DateTime.Now;

        // Uses local time, formatted as day, abbreviated month, four-digit year and 24-hour clock.
        string formattedString = now.ToString("dd MMM yyyy, HH:mm");

        // Overwrites status and time on the caller's object, so each printed line reflects only
        // the latest call.
        printData.status = status;
        printData.time = formattedString;

        string jsonvalue = JsonConvert.SerializeObject(printData);

        Console.WriteLine(jsonvalue);
    }

    public static void DataResponse(int code, object? data, string message)
    {
        // Used for argument errors, and data is null in every call shown.
        ResponseJSON jsonResponse = new ResponseJSON();
        jsonResponse.code = code;
        jsonResponse.data= data;
        jsonResponse.message = message;

        string jsonvalue = JsonConvert.SerializeObject(jsonResponse);

        Console.WriteLine(jsonvalue);
    }
}
