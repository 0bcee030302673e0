/// <summary>
/// A stored file of a gallery item, as Gallery.download and Gallery.thumbnail carry it.
/// </summary>
public class Content
{
    public string link { get; set; }
    public string filename { get; set; }
}
