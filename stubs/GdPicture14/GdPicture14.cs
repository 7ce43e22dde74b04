// Stand-in for GdPicture14 (imaging toolkit and viewer): images are System.Drawing bitmaps kept by id, and the viewer
// shows the current one as its background image. Enums carry only the numeric values the designer casts to them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace GdPicture14
{
    /// <summary>
    /// Imaging calls keep images in one static table under increasing integer ids, and GdViewer
    /// displays an image by id, copying its selected page into a new bitmap on each show. Releasing
    /// an id through either class disposes the image.
    /// </summary>
    public enum GdPictureStatus { OK = 0, GenericError = 1, InvalidParameter = 2, FileNotFound = 10 }
    public enum DisplayQuality { Auto = 0, Low = 1, Bicubic = 2, HighQualityBicubic = 3 }
    public enum ViewerDocumentAlignment { Center = 0, TopLeft = 1, TopCenter = 2 }
    public enum ViewerDocumentPosition { Center = 0, TopLeft = 1, TopCenter = 2 }
    public enum MouseButton { None = 0, Left = 1, Right = 2, Middle = 3 }
    public enum ViewerMouseMode { None = 0, AreaSelection = 1, Pan = 2, AreaZooming = 3 }
    public enum ViewerMouseWheelMode { Zoom = 0, Scroll = 1 }
    public enum PageDisplayMode { SinglePageView = 0, MultiplePagesView = 1 }
    public enum PdfRasterizerEngine { Default = 65535 }
    public enum ViewerZoomMode { ZoomMode100 = 0, ZoomModeFitToViewer = 1, ZoomModeWidthViewer = 2, ZoomModeCustom = 3 }
    public enum PrinterColorMode { Default = 0, Monochrome = 1, Color = 2 }
    public enum PrintSizeOption { PrintSizeOptionAdaptToPaper = 0, PrintSizeOptionAdaptToPaperIfNeeded = 1, PrintSizeOptionActualSize = 2 }

    internal static class ImageStore
    {
        private static int next;
        private static readonly Dictionary<int, Image> images = new Dictionary<int, Image>();
        public static int Add(Image image) { images[++next] = image; return next; }
        public static Image Get(int id) => images.TryGetValue(id, out var i) ? i : null;
        public static void Release(int id) { if (images.TryGetValue(id, out var i)) { i.Dispose(); images.Remove(id); } }
    }

    // The toolkit's licence: no key is valid with the stand-in, so registering one always fails.
    public class LicenseManager
    {
        public bool RegisterKEY(string key) => false;
    }

    public class GdPictureImaging : IDisposable
    {
        public int CreateGdPictureImageFromFile(string filePath) => ImageStore.Add(Image.FromFile(filePath));
        public int TiffCreateMultiPageFromFile(string filePath) => ImageStore.Add(Image.FromFile(filePath));
        public GdPictureStatus Rotate(int imageId, RotateFlipType rotation)
        {
            var image = ImageStore.Get(imageId);
            if (image == null) return GdPictureStatus.InvalidParameter;
            image.RotateFlip(rotation);
            return GdPictureStatus.OK;
        }
        public Bitmap GetBitmapFromGdPictureImage(int imageId) => ImageStore.Get(imageId) is Image i ? new Bitmap(i) : null;
        public GdPictureStatus ReleaseGdPictureImage(int imageId) { ImageStore.Release(imageId); return GdPictureStatus.OK; }
        public void Dispose() { }
    }

    /// <summary>Shows the current image (one page of it) as the background image; zoom is fit or actual size.</summary>
    public class GdViewer : UserControl
    {
        private int imageId;
        private int page;
        private PrinterColorMode colorMode;
        private string documentName = "";
        private bool autoRotation;

        public GdViewer() { BackgroundImageLayout = ImageLayout.Zoom; }

        public bool AllowDropFile { get; set; }
        public bool AnimateGIF { get; set; }
        public bool AnnotationDropShadow { get; set; }
        public Color AnnotationResizeRotateHandlesColor { get; set; }
        public float AnnotationResizeRotateHandlesScale { get; set; }
        public Color AnnotationSelectionLineColor { get; set; }
        public bool ContinuousViewMode { get; set; }
        public DisplayQuality DisplayQuality { get; set; }
        public bool DisplayQualityAuto { get; set; }
        public ViewerDocumentAlignment DocumentAlignment { get; set; }
        public ViewerDocumentPosition DocumentPosition { get; set; }
        public bool DrawPageBorders { get; set; }
        public bool EnableDeferredPainting { get; set; }
        public bool EnabledProgressBar { get; set; }
        public bool EnableICM { get; set; }
        public bool EnableMenu { get; set; }
        public bool EnableMouseWheel { get; set; }
        public bool EnableTextSelection { get; set; }
        public bool ForceScrollBars { get; set; }
        public bool ForceTemporaryMode { get; set; }
        public float Gamma { get; set; }
        public bool HQAnnotationRendering { get; set; }
        public bool IgnoreDocumentResolution { get; set; }
        public bool KeepDocumentPosition { get; set; }
        public bool LockViewer { get; set; }
        public int MagnifierHeight { get; set; }
        public int MagnifierWidth { get; set; }
        public float MagnifierZoomX { get; set; }
        public float MagnifierZoomY { get; set; }
        public MouseButton MouseButtonForMouseMode { get; set; }
        public ViewerMouseMode MouseMode { get; set; }
        public ViewerMouseWheelMode MouseWheelMode { get; set; }
        public Color PageBordersColor { get; set; }
        public int PageBordersPenSize { get; set; }
        public PageDisplayMode PageDisplayMode { get; set; }
        public bool PdfDisplayFormField { get; set; }
        public bool PdfEnableFileLinks { get; set; }
        public bool PdfEnableLinks { get; set; }
        public bool PdfIncreaseTextContrast { get; set; }
        public PdfRasterizerEngine PdfRasterizerEngine { get; set; }
        public bool PdfShowDialogForPassword { get; set; }
        public bool PdfShowOpenFileDialogForDecryption { get; set; }
        public bool PdfVerifyDigitalCertificates { get; set; }
        public Color RectBorderColor { get; set; }
        public int RectBorderSize { get; set; }
        public bool RectIsEditable { get; set; }
        public bool RegionsAreEditable { get; set; }
        public bool RenderGdPictureAnnots { get; set; }
        public bool ScrollBars { get; set; }
        public short ScrollLargeChange { get; set; }
        public short ScrollSmallChange { get; set; }
        public bool SilentMode { get; set; }
        public RotateFlipType ViewRotation { get; set; }
        /// <summary>
        /// Setting Zoom or ZoomMode directly changes nothing on screen in this stub, because only
        /// SetZoom100 and SetZoomFitViewer switch the layout. The real viewer redraws at the new
        /// zoom.
        /// </summary>
        public double Zoom { get; set; }
        public bool ZoomCenterAtMousePosition { get; set; }
        public ViewerZoomMode ZoomMode { get; set; }
        public int ZoomStep { get; set; }
        public int CurrentPage => page + 1;
        public int PageCount => ImageStore.Get(imageId) is Image i ? i.GetFrameCount(FrameDimension.Page) : 0;

        public GdPictureStatus DisplayFromGdPictureImage(int id) { imageId = id; page = 0; return Show(); }
        public GdPictureStatus ReleaseGdPictureImage(int id) { if (id == imageId) CloseDocument(); ImageStore.Release(id); return GdPictureStatus.OK; }
        public void CloseDocument() { imageId = 0; BackgroundImage = null; }
        public GdPictureStatus DisplayNextPage() { if (page + 1 < PageCount) page++; return Show(); }
        public GdPictureStatus DisplayPreviousPage() { if (page > 0) page--; return Show(); }
        public GdPictureStatus Rotate(RotateFlipType rotation) { ImageStore.Get(imageId)?.RotateFlip(rotation); return Show(); }
        public void SetZoom100() { ZoomMode = ViewerZoomMode.ZoomMode100; BackgroundImageLayout = ImageLayout.None; }
        public void SetZoomFitViewer() { ZoomMode = ViewerZoomMode.ZoomModeFitToViewer; BackgroundImageLayout = ImageLayout.Zoom; }

        private GdPictureStatus Show()
        {
            var image = ImageStore.Get(imageId);
            if (image == null) { BackgroundImage = null; return GdPictureStatus.InvalidParameter; }
            if (PageCount > 1) image.SelectActiveFrame(FrameDimension.Page, page);
            BackgroundImage = new Bitmap(image);
            return GdPictureStatus.OK;
        }

        public void PrintSetColorMode(PrinterColorMode mode) => colorMode = mode;
        public void PrintSetDocumentName(string name) => documentName = name;
        /// <summary>
        /// This stub ignores both settings, unlike the real viewer, which can show printing
        /// progress and applies the chosen standard paper size.
        /// </summary>
        public void PrintSetShowPrintingProgress(bool show) { }
        public void PrintSetStdPaperSize(int paperSize) { }
        public void PrintSetAutoRotation(bool value) => autoRotation = value;

        /// <summary>Asks for a printer and prints the current page scaled to the paper.</summary>
        public bool PrintDialog(IWin32Window owner, PrintSizeOption option)
        {
            var image = BackgroundImage;
            if (image == null) return false;
            using (var doc = new PrintDocument { DocumentName = documentName })
            using (var dialog = new System.Windows.Forms.PrintDialog { Document = doc })
            {
                doc.DefaultPageSettings.Color = colorMode != PrinterColorMode.Monochrome;
                doc.DefaultPageSettings.Landscape = autoRotation && image.Width > image.Height;
                doc.PrintPage += (s, e) => e.Graphics.DrawImage(image, e.MarginBounds);
                if (dialog.ShowDialog(owner) != DialogResult.OK) return false;
                doc.Print();
                return true;
            }
        }
    }
}
