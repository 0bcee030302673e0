/// <summary>
/// Describes the print job that arrives as JSON and is echoed back on stdout, with qty as the copy
/// count and with status and time filled in by Program.ReturnJson.
/// </summary>
public class PrintData
{
    public string _id { get; set; }
    public string id { get; set; }
    public string link { get; set; }
    public string thumbnail { get; set; }
    public string filename { get; set; }
    public short qty { get; set; }
    public string time { get; set; }
    public string status { get; set; }
}
