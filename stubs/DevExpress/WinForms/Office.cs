// Stand-in for DevExpress.Office (shared by the RichEdit/Spreadsheet controls): measurement units, the URI provider service that
// HTML export consults for images and style sheets, and the image wrapper handed to it.
namespace DevExpress.Office
{
    public enum DocumentUnit { Document, Inch, Millimeter, Centimeter, Point }
}

namespace DevExpress.Office.Utils
{
    public static partial class Units
    {
        public static float DocumentsToPixelsF(float value, float dpi) => value * dpi / 300f;
    }

    /// <summary>An image of a document, as handed to an IUriProvider.</summary>
    public partial class OfficeImage
    {
        public string Uri { get; set; }
        public DevExpress.Drawing.DXImage DXImage { get; set; }
    }
}

namespace DevExpress.Office.Services
{
    public interface IUriProvider
    {
        string CreateCssUri(string rootUri, string styleText, string relativeUri);
        string CreateImageUri(string rootUri, Utils.OfficeImage image, string relativeUri);
    }

    public interface IUriProviderService
    {
        void RegisterProvider(IUriProvider provider);
        void UnregisterProvider(IUriProvider provider);
    }
}
