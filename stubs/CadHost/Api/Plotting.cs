// Stand-in for the CAD system's .NET API (Autodesk.AutoCAD.PlottingServices): the fixed list of plot
// devices, media and style sheets, plot configurations, and a plot engine that writes one PDF page per
// plotted sheet (PDFsharp; empty pages of the plotted paper size, nothing is rendered).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using AcRx = Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.PlottingServices
{
    public enum PlotToFileCapability { NoPlotToFile = 0, PlotToFileAllowed = 1, MustPlotToFile = 2 }
    public enum ProcessPlotState { NotPlotting = 0, ForegroundPlotting = 2 }
    public enum MatchingPolicy { MatchEnabled = 2 }
    public enum PlotMessageIndex { DialogTitle = 0, CancelJobButtonMessage, CancelSheetButtonMessage, SheetSetProgressCaption, SheetProgressCaption }

    internal sealed class PaperMedia
    {
        public PaperMedia(string canonical, string local, double w, double h) { Canonical = canonical; Local = local; Width = w; Height = h; }
        public string Canonical, Local;
        public double Width, Height;   // millimetres
    }

    internal sealed class PlotDevice
    {
        public string Name, Driver, Port;
        public PlotToFileCapability ToFile;
        public PaperMedia[] Media;
        public PaperMedia FindMedia(string name) => Media.FirstOrDefault(m => m.Canonical == name);
    }

    /// <summary>The stand-in's devices: "None", a PDF device that must plot to a file, and a printer.</summary>
    internal static class PlotDevices
    {
        public const string NoneName = "None", PdfName = "DWG To PDF.pc3", PrinterName = "Office Printer";
        static PaperMedia M(string canonical, string local, double w, double h) => new PaperMedia(canonical, local, w, h);
        static readonly PaperMedia[] printerMedia =
        {
            M("A4", "A4 (210 x 297 mm)", 210, 297), M("A3", "A3 (297 x 420 mm)", 297, 420),
            M("Letter", "Letter (8.5 x 11 in)", 215.9, 279.4), M("Tabloid", "Tabloid (11 x 17 in)", 279.4, 431.8),
        };
        public static readonly PlotDevice[] All =
        {
            new PlotDevice { Name = NoneName, Driver = "", Port = "None", ToFile = PlotToFileCapability.NoPlotToFile, Media = printerMedia },
            new PlotDevice { Name = PdfName, Driver = "PDF file driver (stand-in)", Port = "FILE:", ToFile = PlotToFileCapability.MustPlotToFile, Media = new[]
            {
                M("ISO_A4_(210.00_x_297.00_MM)", "ISO A4 (210.00 x 297.00 MM)", 210, 297),
                M("ISO_A4_(297.00_x_210.00_MM)", "ISO A4 (297.00 x 210.00 MM)", 297, 210),
                M("ISO_A3_(420.00_x_297.00_MM)", "ISO A3 (420.00 x 297.00 MM)", 420, 297),
                M("ISO_A1_(841.00_x_594.00_MM)", "ISO A1 (841.00 x 594.00 MM)", 841, 594),
                M("ANSI_B_(17.00_x_11.00_Inches)", "ANSI B (17.00 x 11.00 Inches)", 431.8, 279.4),
            } },
            new PlotDevice { Name = PrinterName, Driver = "System printer driver (stand-in)", Port = "USB001", ToFile = PlotToFileCapability.PlotToFileAllowed, Media = printerMedia },
        };
        public static readonly string[] StyleSheets = { "acad.ctb", "monochrome.ctb", "grayscale.ctb", "acad.stb", "monochrome.stb" };
        public static PlotDevice Find(string name) => All.FirstOrDefault(d => string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public sealed class PlotConfig
    {
        readonly PlotDevice device;
        internal PlotConfig(PlotDevice d) { device = d; }
        public string DeviceName => device.Name;
        public string DriverName => device.Driver;
        public string PortName => device.Port;
        public PlotToFileCapability PlotToFileCapability => device.ToFile;
    }

    public static class PlotConfigManager
    {
        public static PlotConfig CurrentConfig { get; private set; } = new PlotConfig(PlotDevices.All[0]);
        public static PlotConfig SetCurrentConfig(string deviceName)
        {
            PlotDevice d = PlotDevices.Find(deviceName) ?? throw new AcRx.Exception(AcRx.ErrorStatus.InvalidInput, "Unknown plot device: " + deviceName);
            return CurrentConfig = new PlotConfig(d);
        }
    }

    /// <summary>What to plot: a layout, optionally with override settings; Validate fills the validated parts.</summary>
    public sealed class PlotInfo : IDisposable
    {
        public ObjectId Layout { get; set; }
        public PlotSettings OverrideSettings { get; set; }
        public PlotSettings ValidatedSettings { get; internal set; }
        public PlotConfig ValidatedConfig { get; internal set; }
        public void Dispose() { }
    }

    public sealed class PlotInfoValidator
    {
        /// <summary>
        /// The policy is stored but never read: Validate below always throws when the media is
        /// missing from the device, whereas AutoCAD with media matching enabled can choose a
        /// matching media instead.
        /// </summary>
        public MatchingPolicy MediaMatchingPolicy { get; set; }
        public void Validate(PlotInfo info)
        {
            PlotSettings ps = info.OverrideSettings ?? info.Layout.Obj as PlotSettings
                ?? throw new AcRx.Exception(AcRx.ErrorStatus.InvalidPlotInfo, "Plot info has no layout or settings.");
            PlotDevice d = PlotDevices.Find(ps.PlotConfigurationName) ?? throw new AcRx.Exception(AcRx.ErrorStatus.InvalidPlotInfo, "Unknown plot device: " + ps.PlotConfigurationName);
            if (d.FindMedia(ps.CanonicalMediaName) == null) throw new AcRx.Exception(AcRx.ErrorStatus.InvalidPlotInfo, "Media " + ps.CanonicalMediaName + " is not available on " + d.Name);
            info.ValidatedSettings = ps;
            info.ValidatedConfig = new PlotConfig(d);
        }
    }

    public static class PlotFactory
    {
        public static ProcessPlotState ProcessPlotState { get; internal set; }
        public static PlotEngine CreatePublishEngine() => new PlotEngine();
    }

    public sealed class PlotPageInfo { }

    /// <summary>Collects the pages of a document and writes them as one PDF at EndDocument when plotting to a file.</summary>
    public sealed class PlotEngine : IDisposable
    {
        readonly List<PlotSettings> pages = new List<PlotSettings>();
        bool toFile; string fileName; PlotInfo info;

        /// <summary>
        /// The dialog and parameters are ignored and only the process state changes; AutoCAD
        /// reports progress through the dialog.
        /// </summary>
        public void BeginPlot(PlotProgressDialog dialog, object parameters) { PlotFactory.ProcessPlotState = ProcessPlotState.ForegroundPlotting; }
        /// <summary>
        /// The document name and number of copies are ignored, so each sheet gives a single page.
        /// </summary>
        public void BeginDocument(PlotInfo plotInfo, string documentName, object parameters, int copies, bool plotToFile, string fileName)
        {
            info = plotInfo; toFile = plotToFile; this.fileName = fileName; pages.Clear();
        }
        public void BeginPage(PlotPageInfo pageInfo, PlotInfo plotInfo, bool lastPage, object parameters) { info = plotInfo; }
        public void BeginGenerateGraphics(object parameters)
        {
            if (info?.ValidatedSettings == null) throw new AcRx.Exception(AcRx.ErrorStatus.InvalidPlotInfo, "Plot info is not validated.");
            if (info.ValidatedConfig.DeviceName == PlotDevices.NoneName) throw new AcRx.Exception(AcRx.ErrorStatus.InvalidPlotInfo, "No plot device selected.");
        }
        public void EndGenerateGraphics(object parameters) { pages.Add(info.ValidatedSettings); }
        public void EndPage(object parameters) { }
        public void EndDocument(object parameters)
        {
            if (!toFile || pages.Count == 0) return;
            using (var pdf = new PdfSharp.Pdf.PdfDocument())
            {
                foreach (PlotSettings ps in pages)
                {
                    // A quarter turn swaps the page sides, so A4 media of 210 x 297 mm plotted at
                    // Degrees090 gives a 297 x 210 mm page.
                    bool turned = ps.PlotRotation == PlotRotation.Degrees090 || ps.PlotRotation == PlotRotation.Degrees270;
                    var page = pdf.AddPage();
                    page.Width = PdfSharp.Drawing.XUnit.FromMillimeter(turned ? ps.PlotPaperSize.Y : ps.PlotPaperSize.X);
                    page.Height = PdfSharp.Drawing.XUnit.FromMillimeter(turned ? ps.PlotPaperSize.X : ps.PlotPaperSize.Y);
                }
                pdf.Save(fileName);
            }
        }
        public void EndPlot(object parameters) { PlotFactory.ProcessPlotState = ProcessPlotState.NotPlotting; }
        public void Dispose() { PlotFactory.ProcessPlotState = ProcessPlotState.NotPlotting; }
    }

    /// <summary>Progress of a plot; the stand-in keeps the values and shows no window.</summary>
    public sealed class PlotProgressDialog : IDisposable
    {
        readonly Dictionary<PlotMessageIndex, string> messages = new Dictionary<PlotMessageIndex, string>();
        public PlotProgressDialog(bool isPreview, int numberOfSheets, bool showCancelSheetButton) { }
        public void set_PlotMsgString(PlotMessageIndex index, string message) { messages[index] = message; }
        public int LowerPlotProgressRange { get; set; }
        public int UpperPlotProgressRange { get; set; }
        public int PlotProgressPos { get; set; }
        public int LowerSheetProgressRange { get; set; }
        public int UpperSheetProgressRange { get; set; }
        public int SheetProgressPos { get; set; }
        public bool IsVisible { get; set; }
        public void OnBeginPlot() { }
        public void OnEndPlot() { }
        public void OnBeginSheet() { }
        public void OnEndSheet() { }
        public void Dispose() { }
    }
}
