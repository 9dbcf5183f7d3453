// Stand-in for DevExpress.Pdf (PdfDocumentProcessor, PdfGraphics, signing, encryption): loads, merges, stamps and saves
// through PDFsharp, extracts text through PdfPig, and signs with a CMS (PKCS#7) signature made by BouncyCastle.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;
using DevExpress.Docs.Stub;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Security;
using PdfSharp.Drawing;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;
using SharpDocument = PdfSharp.Pdf.PdfDocument;
using SharpPage = PdfSharp.Pdf.PdfPage;

namespace DevExpress.Pdf
{
    public enum PdfCompatibility { Pdf, PdfA1b, PdfA2b, PdfA3b }
    public enum PdfStringAlignment { Near, Center, Far }
    public enum PdfAcroFormFieldRotation { Rotate0 = 0, Rotate90 = 90, Rotate180 = 180, Rotate270 = 270 }
    public enum PdfDocumentPrintingPermissions { NotAllowed, LowQuality, Allowed }
    public enum PdfDocumentDataExtractionPermissions { NotAllowed, Accessibility, Allowed }
    public enum PdfDocumentModificationPermissions { NotAllowed, DocumentAssembling, Allowed }
    public enum PdfDocumentInteractivityPermissions { NotAllowed, FormFilling, FormFillingAndSigning, Allowed }

    /// <summary>A rectangle in PDF points: left, bottom, right, top.</summary>
    public class PdfRectangle
    {
        public PdfRectangle(double left, double bottom, double right, double top)
        {
            Left = Math.Min(left, right); Right = Math.Max(left, right); Bottom = Math.Min(bottom, top); Top = Math.Max(bottom, top);
        }
        public double Left { get; }
        public double Bottom { get; }
        public double Right { get; }
        public double Top { get; }
        public double Width => Right - Left;
        public double Height => Top - Bottom;
    }

    public static class PdfPaperSize
    {
        public static PdfRectangle A4 => new PdfRectangle(0, 0, 595.276, 841.89);
        public static PdfRectangle Letter => new PdfRectangle(0, 0, 612, 792);
    }

    public class PdfCreationOptions
    {
        public PdfCompatibility Compatibility { get; set; }
        public bool DisableEmbeddingAllFonts { get; set; }
    }

    public class PdfTextExtractionOptions
    {
        public bool ClipToCropBox { get; set; } = true;
    }

    public class PdfEncryptionOptions
    {
        public PdfDocumentPrintingPermissions PrintingPermissions { get; set; } = PdfDocumentPrintingPermissions.Allowed;
        public PdfDocumentDataExtractionPermissions DataExtractionPermissions { get; set; } = PdfDocumentDataExtractionPermissions.Allowed;
        public PdfDocumentModificationPermissions ModificationPermissions { get; set; } = PdfDocumentModificationPermissions.Allowed;
        public PdfDocumentInteractivityPermissions InteractivityPermissions { get; set; } = PdfDocumentInteractivityPermissions.Allowed;

        /// <summary>Sets PDFsharp's permissions; with no password given, a random owner password keeps them in force.</summary>
        internal string ApplyTo(SharpDocument doc)
        {
            var s = doc.SecuritySettings;
            string owner = Guid.NewGuid().ToString("N");
            s.OwnerPassword = owner;
            s.PermitPrint = PrintingPermissions != PdfDocumentPrintingPermissions.NotAllowed;
            s.PermitFullQualityPrint = PrintingPermissions == PdfDocumentPrintingPermissions.Allowed;
            s.PermitExtractContent = DataExtractionPermissions == PdfDocumentDataExtractionPermissions.Allowed;
            s.PermitModifyDocument = ModificationPermissions == PdfDocumentModificationPermissions.Allowed;
            s.PermitAssembleDocument = ModificationPermissions != PdfDocumentModificationPermissions.NotAllowed;
            s.PermitAnnotations = InteractivityPermissions == PdfDocumentInteractivityPermissions.Allowed;
            s.PermitFormsFill = InteractivityPermissions != PdfDocumentInteractivityPermissions.NotAllowed;
            return owner;
        }
    }

    public class PdfSaveOptions
    {
        public PdfSignature Signature { get; set; }
        public PdfEncryptionOptions EncryptionOptions { get; set; }
    }

    public class PdfStringFormat
    {
        public PdfStringAlignment Alignment { get; set; }
        public PdfStringAlignment LineAlignment { get; set; }
        /// <summary>A new format each call, so callers may change it freely.</summary>
        public static PdfStringFormat GenericTypographic => new PdfStringFormat();
    }

    /// <summary>A page of the loaded document (wraps the PDFsharp page).</summary>
    public class PdfPage
    {
        internal PdfPage(SharpPage page) { Page = page; }
        internal SharpPage Page { get; }
        public PdfRectangle MediaBox => Convert(Page.MediaBox);
        // PDFsharp's CropBox/ArtBox getters add an empty box to a page that has none, so look before reading.
        public PdfRectangle CropBox => Page.Elements.ContainsKey("/CropBox") && !Page.CropBox.IsEmpty ? Convert(Page.CropBox) : MediaBox;
        public PdfRectangle ArtBox => Page.Elements.ContainsKey("/ArtBox") && !Page.ArtBox.IsEmpty ? Convert(Page.ArtBox) : CropBox;
        private static PdfRectangle Convert(PdfSharp.Pdf.PdfRectangle r) => new PdfRectangle(r.X1, r.Y1, r.X2, r.Y2);
    }

    public class PdfDocument
    {
        internal PdfDocument(SharpDocument doc) { Pages = doc.Pages.Cast<SharpPage>().Select(p => new PdfPage(p)).ToList(); }
        public IList<PdfPage> Pages { get; }
    }

    /// <summary>Loads, merges, stamps, extracts text from and saves PDF documents.</summary>
    public class PdfDocumentProcessor : IDisposable
    {
        private SharpDocument doc;
        private PdfDocument wrapper;
        private Stream immediateTarget;
        private string ownerPassword;
        private byte[] signedEncrypted;

        internal static byte[] ReadAll(Stream s)
        {
            if (s.CanSeek) s.Position = 0;
            var ms = new MemoryStream();
            s.CopyTo(ms);
            return ms.ToArray();
        }

        private void Open(byte[] bytes, string password = null)
        {
            SystemFontResolver.Ensure();
            ownerPassword = password;
            signedEncrypted = null;
            wrapper = null;
            try
            {
                doc = password == null ? PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify)
                                       : PdfReader.Open(new MemoryStream(bytes), password, PdfDocumentOpenMode.Modify);
            }
            catch (Exception) when (password == null && IsSignedAndEncrypted(bytes))
            {
                // As after SaveDocument: PDFsharp cannot read such a file, so it is kept for text extraction only.
                doc = null;
                signedEncrypted = bytes;
            }
        }

        private static bool IsSignedAndEncrypted(byte[] bytes)
        {
            string text = System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(bytes);
            return text.Contains("/Encrypt") && text.Contains("/ByteRange");
        }

        private SharpDocument Doc => doc ?? throw new InvalidOperationException("No document is loaded.");

        public PdfDocument Document => doc == null ? null : (wrapper ?? (wrapper = new PdfDocument(doc)));

        public void LoadDocument(Stream stream) => Open(ReadAll(stream));
        public void LoadDocument(string fileName) => Open(File.ReadAllBytes(fileName));

        /// <summary>Creates an empty document that is written to the stream when the processor is disposed.</summary>
        public void CreateEmptyDocument(Stream stream, PdfCreationOptions options)
        {
            // The options are not read here, so Compatibility and DisableEmbeddingAllFonts change
            // nothing in this stub, unlike DevExpress, which makes a PDF/A document when a PDF/A
            // compatibility is chosen.
            SystemFontResolver.Ensure();
            doc = new SharpDocument();
            wrapper = null;
            immediateTarget = stream;
        }

        public PdfPage AddNewPage(PdfRectangle mediaBox)
        {
            var p = Doc.AddPage();
            p.Width = XUnit.FromPoint(mediaBox.Width);
            p.Height = XUnit.FromPoint(mediaBox.Height);
            wrapper = null;
            return Document.Pages.Last();
        }

        public void AppendDocument(Stream stream)
        {
            if (doc == null) { doc = new SharpDocument(); SystemFontResolver.Ensure(); }
            using (var other = PdfReader.Open(new MemoryStream(ReadAll(stream)), PdfDocumentOpenMode.Import))
                foreach (SharpPage p in other.Pages) doc.AddPage(p);
            wrapper = null;
        }

        public void AppendDocument(string fileName) { using (var fs = File.OpenRead(fileName)) AppendDocument(fs); }

        public PdfGraphics CreateGraphics() => new PdfGraphics();

        public void SaveDocument(string fileName) { using (var fs = File.Create(fileName)) SaveDocument(fs); }

        public void SaveDocument(Stream stream) => SaveDocument(stream, null);

        public void SaveDocument(Stream stream, PdfSaveOptions options)
        {
            string password = null;
            if (options?.EncryptionOptions != null) password = options.EncryptionOptions.ApplyTo(Doc);
            if (options?.Signature != null)
                DigitalSignatureHandler.ForDocument(Doc, new CmsSigner(options.Signature.Signer, options.Signature.Name), options.Signature.ToOptions());
            var ms = new MemoryStream();
            Doc.Save(ms, false);
            var bytes = ms.ToArray();
            stream.Write(bytes, 0, bytes.Length);
            stream.Flush();
            // The processor goes on with the saved document, as saved. PDFsharp cannot read back a signed and encrypted
            // file (it tries to decrypt the signature's contents), so such a document is only kept for text extraction.
            if (options?.Signature != null && password != null) { doc = null; wrapper = null; signedEncrypted = bytes; }
            else Open(bytes, password);
        }

        /// <summary>All text of the document, pages separated by line breaks.</summary>
        public string Text => string.Join(Environment.NewLine, ExtractPages().Select(t => t.Item2));

        /// <summary>Text of one page (1-based page number).</summary>
        public string GetPageText(int pageNumber) => GetPageText(pageNumber, new PdfTextExtractionOptions());
        /// <summary>
        /// The extraction options are ignored in this stub, so ClipToCropBox has no effect, while
        /// DevExpress uses it to leave out text that lies outside the page's crop box.
        /// </summary>
        public string GetPageText(int pageNumber, PdfTextExtractionOptions options) => ExtractPages().First(t => t.Item1 == pageNumber).Item2;

        private List<Tuple<int, string>> ExtractPages()
        {
            byte[] bytes = signedEncrypted;
            if (doc != null || bytes == null)
            {
                var ms = new MemoryStream();
                Doc.Save(ms, false);
                bytes = ms.ToArray();
                Open(bytes, ownerPassword);
            }
            using (var pig = UglyToad.PdfPig.PdfDocument.Open(bytes))
                return pig.GetPages().Select(p => Tuple.Create(p.Number, ContentOrderTextExtractor.GetText(p))).ToList();
        }

        public void CloseDocument()
        {
            if (immediateTarget != null && doc != null)
            {
                var ms = new MemoryStream();
                doc.Save(ms, false);
                ms.Position = 0;
                ms.CopyTo(immediateTarget);
                immediateTarget.Flush();
            }
            immediateTarget = null;
            doc = null;
            wrapper = null;
        }

        public void Dispose() => CloseDocument();
    }

    /// <summary>Collects drawing operations and adds them to a page's foreground.</summary>
    public class PdfGraphics : IDisposable
    {
        private readonly List<Action<XGraphics>> operations = new List<Action<XGraphics>>();
        private static XGraphics measure;

        internal PdfGraphics() { SystemFontResolver.Ensure(); }

        internal static XFont ToXFont(Font font)
        {
            var style = (font.Bold ? XFontStyleEx.Bold : 0) | (font.Italic ? XFontStyleEx.Italic : 0);
            return new XFont(font.Name, font.SizeInPoints, style);
        }

        public SizeF MeasureString(string text, Font font)
        {
            if (measure == null) measure = XGraphics.CreateMeasureContext(new XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards);
            var size = measure.MeasureString(text ?? "", ToXFont(font));
            return new SizeF((float)size.Width, (float)size.Height);
        }

        public void TranslateTransform(float dx, float dy) => operations.Add(g => g.TranslateTransform(dx, dy));
        public void RotateTransform(float degree) => operations.Add(g => g.RotateTransform(degree));

        public void DrawString(string text, Font font, Brush brush, RectangleF layoutRect, PdfStringFormat format)
        {
            var xfont = ToXFont(font);
            var color = brush is SolidBrush sb ? sb.Color : Color.Black;
            var xformat = new XStringFormat { Alignment = (XStringAlignment)(int)format.Alignment, LineAlignment = (XLineAlignment)(int)format.LineAlignment };
            operations.Add(g => g.DrawString(text ?? "", xfont, new XSolidBrush(XColor.FromArgb(color.A, color.R, color.G, color.B)),
                new XRect(layoutRect.X, layoutRect.Y, layoutRect.Width, layoutRect.Height), xformat));
        }

        public void DrawString(string text, Font font, Brush brush, PointF point)
            => DrawString(text, font, brush, new RectangleF(point, MeasureString(text, font)), new PdfStringFormat());

        public void DrawImage(Image image, RectangleF bounds)
        {
            var png = new MemoryStream();
            image.Save(png, System.Drawing.Imaging.ImageFormat.Png);
            var bytes = png.ToArray();
            operations.Add(g => { using (var xi = XImage.FromStream(new MemoryStream(bytes))) g.DrawImage(xi, bounds.X, bounds.Y, bounds.Width, bounds.Height); });
        }

        /// <summary>Draws everything recorded so far onto the page; units are 1/dpi inch from the page's top-left corner.</summary>
        public void AddToPageForeground(PdfPage page, float dpiX, float dpiY)
        {
            using (var g = XGraphics.FromPdfPage(page.Page, XGraphicsPdfPageOptions.Append))
            {
                g.ScaleTransform(72.0 / dpiX, 72.0 / dpiY);
                foreach (var op in operations) op(g);
            }
        }

        public void AddToPageForeground(PdfPage page) => AddToPageForeground(page, 72, 72);

        public void Dispose() { }
    }

    /// <summary>Makes CMS (PKCS#7, detached) signatures with a certificate's private key.</summary>
    public class Pkcs7Signer
    {
        public Pkcs7Signer(X509Certificate2 certificate) { Certificate = certificate ?? throw new ArgumentNullException(nameof(certificate)); }
        internal X509Certificate2 Certificate { get; }

        /// <summary>Bytes reserved in the document for the signature.</summary>
        public virtual int GetSignatureSize() => 4096 + 2 * Certificate.RawData.Length;

        internal byte[] Sign(byte[] data)
        {
            AsymmetricAlgorithm key = (AsymmetricAlgorithm)Certificate.GetRSAPrivateKey() ?? Certificate.PrivateKey;
            if (key == null) throw new CryptographicException("The certificate has no private key.");
            var bcCert = DotNetUtilities.FromX509Certificate(Certificate);
            var gen = new CmsSignedDataGenerator();
            gen.AddSigner(DotNetUtilities.GetKeyPair(key).Private, bcCert, CmsSignedGenerator.DigestSha256);
            gen.AddCertificates(Org.BouncyCastle.Utilities.Collections.CollectionUtilities.CreateStore(new[] { bcCert }));
            return gen.Generate(new CmsProcessableByteArray(data), false).GetEncoded("DER");
        }
    }

    /// <summary>Hands a Pkcs7Signer to PDFsharp's signature handler.</summary>
    internal sealed class CmsSigner : IDigitalSigner
    {
        private readonly Pkcs7Signer signer;
        public CmsSigner(Pkcs7Signer signer, string name) { this.signer = signer; CertificateName = string.IsNullOrEmpty(name) ? signer.Certificate.GetNameInfo(X509NameType.SimpleName, false) : name; }
        public string CertificateName { get; }
        public Task<int> GetSignatureSizeAsync() => Task.FromResult(signer.GetSignatureSize());
        public Task<byte[]> GetSignatureAsync(Stream stream)
        {
            var ms = new MemoryStream();
            var buffer = new byte[81920];   // PDFsharp's ranged stream cannot answer CanSeek, so no Stream.CopyTo
            stream.Position = 0;
            for (int n; (n = stream.Read(buffer, 0, buffer.Length)) > 0;) ms.Write(buffer, 0, n);
            return Task.FromResult(signer.Sign(ms.ToArray()));
        }
    }

    /// <summary>An invisible signature applied by PdfDocumentProcessor.SaveDocument.</summary>
    public class PdfSignature
    {
        public PdfSignature(X509Certificate2 certificate) { Signer = new Pkcs7Signer(certificate); }
        internal Pkcs7Signer Signer { get; }
        public string Location { get; set; }
        public string ContactInfo { get; set; }
        public string Reason { get; set; }
        public string Name { get; set; }
        internal DigitalSignatureOptions ToOptions() => new DigitalSignatureOptions { Location = Location, ContactInfo = ContactInfo, Reason = Reason, AppName = "DevExpress.Docs.Stub" };
    }

    public class PdfSignatureFieldInfo
    {
        public PdfSignatureFieldInfo(int pageNumber) { PageNumber = pageNumber; }
        public int PageNumber { get; }
        public PdfRectangle SignatureBounds { get; set; }
        public PdfAcroFormFieldRotation RotationAngle { get; set; }
    }

    public class PdfSignatureBuilder
    {
        private byte[] image;
        public PdfSignatureBuilder(Pkcs7Signer signer) : this(signer, null) { }
        public PdfSignatureBuilder(Pkcs7Signer signer, PdfSignatureFieldInfo fieldInfo) { Signer = signer; FieldInfo = fieldInfo; }
        internal Pkcs7Signer Signer { get; }
        internal PdfSignatureFieldInfo FieldInfo { get; }
        public string Location { get; set; }
        public string ContactInfo { get; set; }
        public string Reason { get; set; }
        public string Name { get; set; }
        public void SetImageData(byte[] imageData) { image = imageData; }
        public void SetImageData(string fileName) { image = File.ReadAllBytes(fileName); }

        internal DigitalSignatureOptions ToOptions()
        {
            // The field's RotationAngle is never passed on, so this stub places the signature
            // field unrotated, unlike DevExpress, which rotates the field by that angle.
            var b = FieldInfo?.SignatureBounds;
            return new DigitalSignatureOptions
            {
                Location = Location, ContactInfo = ContactInfo, Reason = Reason, AppName = "DevExpress.Docs.Stub",
                PageIndex = b == null ? 0 : Math.Max(0, FieldInfo.PageNumber - 1),
                Rectangle = b == null ? new XRect() : new XRect(b.Left, b.Bottom, b.Width, b.Height),
                AppearanceHandler = b != null && image != null ? new ImageAppearance(image) : null
            };
        }

        private sealed class ImageAppearance : PdfSharp.Pdf.Annotations.IAnnotationAppearanceHandler
        {
            private readonly byte[] bytes;
            public ImageAppearance(byte[] bytes) { this.bytes = bytes; }
            public void DrawAppearance(XGraphics gfx, XRect rect)
            {
                using (var xi = XImage.FromStream(new MemoryStream(bytes))) gfx.DrawImage(xi, 0, 0, rect.Width, rect.Height);
            }
        }
    }

    /// <summary>Applies one or more signatures to a document, one after the other.</summary>
    public class PdfDocumentSigner : IDisposable
    {
        private readonly byte[] source;
        public PdfDocumentSigner(Stream stream) { source = PdfDocumentProcessor.ReadAll(stream); }

        public void SaveDocument(Stream stream, params PdfSignatureBuilder[] signatures)
        {
            SystemFontResolver.Ensure();
            var bytes = source;
            foreach (var builder in signatures)
            {
                using (var doc = PdfReader.Open(new MemoryStream(bytes), PdfDocumentOpenMode.Modify))
                {
                    DigitalSignatureHandler.ForDocument(doc, new CmsSigner(builder.Signer, builder.Name), builder.ToOptions());
                    var ms = new MemoryStream();
                    // A later signature is an update written after the earlier bytes, which the earlier signatures keep framing.
                    if (System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(bytes).Contains("/ByteRange")) ms.Write(bytes, 0, bytes.Length);
                    doc.Save(ms, false);
                    bytes = ms.ToArray();
                }
            }
            stream.Write(bytes, 0, bytes.Length);
            stream.Flush();
        }

        public void SaveDocument(string fileName, params PdfSignatureBuilder[] signatures) { using (var fs = File.Create(fileName)) SaveDocument(fs, signatures); }

        public void Dispose() { }
    }
}
