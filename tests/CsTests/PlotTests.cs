/*
 * Tests Plot's static helpers on settings built with NewSettings or read from drawings: matching
 * paper across devices, choosing orientation from the plot window, listing page setups, and
 * running plots to PDF, including a hidden plot on a device that fails. The base class opens the
 * activation gate before each test and closes all documents afterwards.
 */
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using BrimeBex;
using Xunit;

namespace CsTests
{
    public class PlotTests : DrawingTest
    {
        const string Pdf = "DWG To PDF.pc3", Printer = "Office Printer";

        [Fact]
        public void SimilarPaperOnOtherDeviceIgnoresOrientation()
        {
            PlotSettings a3 = NewSettings(Pdf, "ISO_A3_(420.00_x_297.00_MM)");
            // The PDF device's landscape A3 matches the printer's paper named "A3", despite the
            // different name and orientation.
            Assert.Equal("A3", Plot.FindSimilarPapersizes(a3, Printer));
        }

        [Fact]
        public void NoSimilarPaperWhenAllAreFarSmaller()
        {
            PlotSettings a1 = NewSettings(Pdf, "ISO_A1_(841.00_x_594.00_MM)");
            // Null is returned when the printer offers no paper near A1.
            Assert.Null(Plot.FindSimilarPapersizes(a1, Printer));
        }

        [Fact]
        public void LandscapeWindowOnPortraitPaperIsTurned()
        {
            PlotSettings ps = NewSettings(Printer, "A4");
            // A window 400 wide and 200 high is landscape, so on upright A4 it is rotated 90
            // degrees.
            PlotSettingsValidator.Current.SetPlotWindowArea(ps, new Extents2d(0, 0, 400, 200));
            Plot.SetAutoOrientation(ps);
            Assert.Equal(PlotRotation.Degrees090, ps.PlotRotation);
            // After the turn, the settings no longer count as portrait.
            Assert.False(Plot.OriPortrait(ps));
        }

        [Fact]
        public void PortraitWindowOnPortraitPaperStaysUpright()
        {
            PlotSettings ps = NewSettings(Printer, "A4");
            // A window 200 wide and 400 high already fits upright paper, so no rotation is
            // applied.
            PlotSettingsValidator.Current.SetPlotWindowArea(ps, new Extents2d(0, 0, 200, 400));
            Plot.SetAutoOrientation(ps);
            Assert.Equal(PlotRotation.Degrees000, ps.PlotRotation);
            Assert.True(Plot.OriPortrait(ps));
        }

        [Fact]
        public void PageSetupsWithLayoutsListModelFirst()
        {
            var names = Plot.GetPlotSettings(Open("A.dwg").Database).Select(p => p.PlotSettingsName).ToArray();
            // Model-space entries come first, and each layout appears as its name in parentheses
            // after the named setups.
            Assert.Equal(new[] { "Model PDF", "(Model)", "PDF A3", "Print A4", "(L1)", "(L2)" }, names);
        }

        [Fact]
        public void PageSetupsWithoutLayoutsAreTheNamedOnes()
        {
            var names = Plot.GetPlotSettings(Open("A.dwg").Database, nolayouts: true).Select(p => p.PlotSettingsName).ToArray();
            // nolayouts drops the parenthesized layout entries and keeps the named ones in the
            // same order.
            Assert.Equal(new[] { "Model PDF", "PDF A3", "Print A4" }, names);
        }

        [Fact]
        public void RunPlotOfLayoutWritesPdfOfItsPaperSize()
        {
            Open("A.dwg");
            // L1 is made current so that its own settings are the ones plotted.
            Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout = "L1";
            PlotSettings ps = Plot.GetPlotSettings(Commons1.ThisDatabase()).Single(p => p.PlotSettingsName == "(L1)");
            // The name has no extension; RunPlot rewrites output through ref, and the check below
            // requires the result to end in .pdf.
            string output = Path.Combine(Path.GetTempPath(), "cstests_runplot_" + System.Guid.NewGuid().ToString("N"));
            using (Transaction tr = Commons1.NewTrans())
                Assert.True(Plot.RunPlot(ps, ref output, tr));
            Assert.EndsWith(".pdf", output);
            using (var pdf = PdfSharp.Pdf.IO.PdfReader.Open(output, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import))
            {
                Assert.Equal(1, pdf.PageCount);
                // Precision 0 compares after rounding to whole millimetres.
                Assert.Equal(420, pdf.Pages[0].Width.Millimeter, 0);
                Assert.Equal(297, pdf.Pages[0].Height.Millimeter, 0);
            }
            File.Delete(output);
        }

        [Fact]
        public void HiddenPlotWhoseGraphicsFailIsReportedAsFailedAndLeavesNoPlotRunning()
        {
            Open("A.dwg");
            LayoutManager.Current.CurrentLayout = "L1";
            PlotSettings ps = Plot.GetPlotSettings(Commons1.ThisDatabase()).Single(p => p.PlotSettingsName == "(L1)");
            // Device "None" cannot plot, so the run must fail.
            PlotSettingsValidator.Current.SetPlotConfigurationName(ps, "None", "A3");
            var results = new System.Collections.Generic.List<string>();
            string output = "";
            using (Transaction tr = Commons1.NewTrans())
                Assert.False(Plot.RunPlot(ps, ref output, tr, results, hidden: true));
            Assert.Contains(results, r => r.StartsWith("Plot failed: No plot device selected."));
            Assert.DoesNotContain("Success.", results);
            // A failed run must also end the plot session.
            Assert.False(Plot.PlotIsInProcess());
        }
    }
}
