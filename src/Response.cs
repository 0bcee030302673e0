/// <summary>
/// Defines the shapes of the JSON the tool exchanges. PrinterJSON and PapersJSON carry printers and
/// paper sizes between calls, and ResponseJSON wraps errors. The remaining classes model nested
/// gallery and event records, with timestamps kept as strings.
/// </summary>
public class Response
{
    public string code { get; set; }
    public Event data { get; set; }
}

public class ResponseRabbit
{
    public Gallery[] gallery { get; set; }
}

public class Gallery
{
    public string id { get; set; }
    public string uid { get; set; }
    public string event_id { get; set; }
    public Content download { get; set; }
    public Content thumbnail { get; set; }
    public bool is_original { get; set; }
    public string[] create_from { get; set; }
    public bool available { get; set; }
    public bool show_gallery { get; set; }
    public Log log { get; set; }
}

public class Event
{
    public string id { get; set; }
    public string name { get; set; }
    public string client_name { get; set; }
    public bool available { get; set; }
    public Log log { get; set; }
}

public class Log
{
    public string created_at { get; set; }
    public string updated_at { get; set; }
}

public class PrintingData
{
    public int index { get; set; }
    public Gallery[] data { get; set; }
    public int total { get; set; }
}

/// <summary>
/// This class is internal, but Newtonsoft still serializes its public properties.
/// </summary>
internal class ResponseJSON
{
    public int code { get; set; }
    public object? data { get; set; }
    public string message { get; set; }
}

public class PrinterJSON
{
    public string printer_name { get; set; }
}

/// <summary>
/// Dimensions are hundredths of an inch, as PaperSize reports them, and are fed straight back into
/// a new PaperSize when printing.
/// </summary>
public class PapersJSON
{
    public string paper_name { get; set; }
    public int paper_width { get; set; }
    public int paper_height { get; set; }
}
