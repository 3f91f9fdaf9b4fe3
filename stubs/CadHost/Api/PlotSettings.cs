// Stand-in for the CAD system's .NET API (Autodesk.AutoCAD.DatabaseServices): page setups, layouts and
// the validator that checks plotter, paper and style names against the stand-in's fixed device list
// (PlotDevices.cs).
using System;
using System.Collections.Specialized;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.PlottingServices;
using AcRx = Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum PlotRotation { Degrees000 = 0, Degrees090 = 1, Degrees180 = 2, Degrees270 = 3 }
    public enum PlotPaperUnit { Millimeters = 1 }
    public enum PlotType { Display = 0, Extents = 1, Limits = 2, View = 3, Window = 4, Layout = 5 }
    public enum StdScaleType { ScaleToFit = 0, StdScaleToFit = 0, StdScale1To1 = 16 }
    public enum PlotSettingsShadePlotType { AsDisplayed = 0 }
    public enum ShadePlotResLevel { Normal = 2 }

    public struct CustomScale
    {
        public CustomScale(double numerator, double denominator) { Numerator = numerator; Denominator = denominator; }
        public double Numerator { get; }
        public double Denominator { get; }
    }

    /// <summary>A page setup: plotter, paper, style sheet, rotation, area and scale.</summary>
    public class PlotSettings : DBObject
    {
        public PlotSettings(bool modelType)
        {
            ModelType = modelType;
            PlotType = modelType ? PlotType.Extents : PlotType.Layout;
            if (modelType) { UseStandardScale = true; StdScaleType = StdScaleType.ScaleToFit; }
            PlotSettingsValidator.Current.SetPlotConfigurationName(this, PlotDevices.NoneName, null);
        }
        public bool ModelType { get; }
        public string PlotSettingsName { get; set; } = "";
        public string PlotConfigurationName { get; internal set; } = "";
        public string CanonicalMediaName { get; internal set; } = "";
        /// <summary>Width and height of the paper in millimetres, as the media defines it (not rotated).</summary>
        public Point2d PlotPaperSize { get; internal set; }
        public PlotPaperUnit PlotPaperUnits { get; internal set; } = PlotPaperUnit.Millimeters;
        public string CurrentStyleSheet { get; internal set; } = "";
        public PlotRotation PlotRotation { get; internal set; }
        public PlotType PlotType { get; internal set; }
        public Extents2d PlotWindowArea { get; internal set; }
        public string PlotViewName { get; internal set; } = "";
        public bool UseStandardScale { get; internal set; }
        public StdScaleType StdScaleType { get; internal set; } = StdScaleType.StdScale1To1;
        public double StdScale { get; internal set; } = 1;
        public CustomScale CustomPrintScale { get; internal set; } = new CustomScale(1, 1);
        public bool PlotCentered { get; internal set; }
        public Point2d PlotOrigin { get; internal set; }
        public bool PlotPlotStyles { get; set; } = true;
        public bool DrawViewportsFirst { get; set; } = true;
        public bool PlotViewportBorders { get; set; }
        public bool PlotHidden { get; set; }
        public bool PlotTransparency { get; set; }
        public bool PrintLineweights { get; set; } = true;
        public bool ScaleLineweights { get; set; }
        public PlotSettingsShadePlotType ShadePlot { get; set; }
        public ShadePlotResLevel ShadePlotResLevel { get; set; } = ShadePlotResLevel.Normal;
        public short ShadePlotCustomDpi { get; set; } = 300;

        /// <summary>Copies every setting and the name; the model type stays as constructed.</summary>
        public void CopyFrom(DBObject other)
        {
            var s = (PlotSettings)other;
            PlotSettingsName = s.PlotSettingsName; PlotConfigurationName = s.PlotConfigurationName;
            CanonicalMediaName = s.CanonicalMediaName; PlotPaperSize = s.PlotPaperSize; PlotPaperUnits = s.PlotPaperUnits;
            CurrentStyleSheet = s.CurrentStyleSheet; PlotRotation = s.PlotRotation; PlotType = s.PlotType;
            PlotWindowArea = s.PlotWindowArea; PlotViewName = s.PlotViewName; UseStandardScale = s.UseStandardScale;
            StdScaleType = s.StdScaleType; StdScale = s.StdScale; CustomPrintScale = s.CustomPrintScale;
            PlotCentered = s.PlotCentered; PlotOrigin = s.PlotOrigin; PlotPlotStyles = s.PlotPlotStyles;
            DrawViewportsFirst = s.DrawViewportsFirst; PlotViewportBorders = s.PlotViewportBorders; PlotHidden = s.PlotHidden;
            PlotTransparency = s.PlotTransparency; PrintLineweights = s.PrintLineweights; ScaleLineweights = s.ScaleLineweights;
            ShadePlot = s.ShadePlot; ShadePlotResLevel = s.ShadePlotResLevel; ShadePlotCustomDpi = s.ShadePlotCustomDpi;
        }
    }

    /// <summary>A layout tab; its plot settings are its own page setup, PlotSettingsName the named setup it came from.</summary>
    public class Layout : PlotSettings
    {
        public Layout(bool modelType) : base(modelType) { }
        public string LayoutName { get; set; } = "";
        public int TabOrder { get; set; }
        public ObjectId BlockTableRecordId { get; internal set; }
    }

    /// <summary>Checks and sets plot settings against the stand-in's devices, media and style sheets.</summary>
    public sealed class PlotSettingsValidator
    {
        public static PlotSettingsValidator Current { get; } = new PlotSettingsValidator();

        static AcRx.Exception Invalid(string what) => new AcRx.Exception(AcRx.ErrorStatus.InvalidInput, what);
        static PlotDevice DeviceOf(PlotSettings ps) => PlotDevices.Find(ps.PlotConfigurationName) ?? throw Invalid("Unknown plot device: " + ps.PlotConfigurationName);

        /// <summary>
        /// Gives only the three fixed devices, whereas AutoCAD lists the installed plotter
        /// configuration files and system printers.
        /// </summary>
        public StringCollection GetPlotDeviceList() => ToCollection(PlotDevices.All.Select(d => d.Name));
        /// <summary>
        /// Gives a fixed list of five style sheets, whereas AutoCAD lists the style files found in
        /// its plot styles folder.
        /// </summary>
        public StringCollection GetPlotStyleSheetList() => ToCollection(PlotDevices.StyleSheets);
        public StringCollection GetCanonicalMediaNameList(PlotSettings ps) => ToCollection(DeviceOf(ps).Media.Select(m => m.Canonical));
        public string GetLocaleMediaName(PlotSettings ps, int index) => DeviceOf(ps).Media[index].Local;
        /// <summary>
        /// Does nothing in this stub, because its device and media lists never change; in AutoCAD
        /// it rereads the device, media and style sheet lists before they are queried.
        /// </summary>
        public void RefreshLists(PlotSettings ps) { }

        /// <summary>A null media keeps the current one when the device has it, else takes the device's first.</summary>
        public void SetPlotConfigurationName(PlotSettings ps, string plotDeviceName, string mediaName)
        {
            PlotDevice d = PlotDevices.Find(plotDeviceName) ?? throw Invalid("Unknown plot device: " + plotDeviceName);
            PaperMedia m = mediaName == null ? (d.FindMedia(ps.CanonicalMediaName) ?? d.Media[0])
                : d.FindMedia(mediaName) ?? throw Invalid("Media " + mediaName + " is not available on " + d.Name);
            ps.PlotConfigurationName = d.Name;
            ps.CanonicalMediaName = m.Canonical;
            ps.PlotPaperSize = new Point2d(m.Width, m.Height);
        }

        public void SetCanonicalMediaName(PlotSettings ps, string mediaName)
        {
            PaperMedia m = DeviceOf(ps).FindMedia(mediaName) ?? throw Invalid("Media " + mediaName + " is not available on " + ps.PlotConfigurationName);
            ps.CanonicalMediaName = m.Canonical;
            ps.PlotPaperSize = new Point2d(m.Width, m.Height);
        }

        public void SetCurrentStyleSheet(PlotSettings ps, string styleSheetName)
        {
            string s = string.IsNullOrEmpty(styleSheetName) ? "" : PlotDevices.StyleSheets.FirstOrDefault(x => string.Equals(x, styleSheetName, StringComparison.OrdinalIgnoreCase));
            ps.CurrentStyleSheet = s ?? throw Invalid("Unknown plot style sheet: " + styleSheetName);
        }

        public void SetPlotRotation(PlotSettings ps, PlotRotation rotation) { ps.PlotRotation = rotation; }
        public void SetPlotWindowArea(PlotSettings ps, Extents2d window) { ps.PlotWindowArea = window; }
        public void SetPlotType(PlotSettings ps, PlotType plotType)
        {
            if (plotType == PlotType.Layout && ps.ModelType) throw Invalid("A model space page setup cannot plot a layout.");
            ps.PlotType = plotType;
        }
        public void SetPlotViewName(PlotSettings ps, string viewName) { ps.PlotViewName = viewName ?? ""; }
        public void SetUseStandardScale(PlotSettings ps, bool useStandard) { ps.UseStandardScale = useStandard; }
        public void SetStdScaleType(PlotSettings ps, StdScaleType scaleType) { ps.UseStandardScale = true; ps.StdScaleType = scaleType; }
        public void SetStdScale(PlotSettings ps, double scale) { ps.StdScale = scale; }
        public void SetCustomPrintScale(PlotSettings ps, CustomScale scale) { ps.UseStandardScale = false; ps.CustomPrintScale = scale; }
        public void SetPlotCentered(PlotSettings ps, bool centered) { ps.PlotCentered = centered; }
        public void SetPlotOrigin(PlotSettings ps, Point2d origin) { ps.PlotOrigin = origin; }
        public void SetPlotPaperUnits(PlotSettings ps, PlotPaperUnit units) { ps.PlotPaperUnits = units; }

        static StringCollection ToCollection(System.Collections.Generic.IEnumerable<string> items)
        {
            var c = new StringCollection();
            foreach (string s in items) c.Add(s);
            return c;
        }
    }
}
