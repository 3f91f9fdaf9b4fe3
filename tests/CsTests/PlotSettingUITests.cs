/*
 * Checks that PlotSettingUI fills its combo boxes from a drawing's database and applies the user's
 * choices to a PlotSettings. A database is loaded, items are selected in the combos, and ApplyAlts
 * writes the chosen style and plotter into the settings, restoring file extensions that were
 * hidden from display.
 */
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using BrimeBex;
using Xunit;

namespace CsTests
{
    public class PlotSettingUITests : DrawingTest
    {
        [Fact]
        public void NamedStyleDrawingFillsCombosWithItsLayoutAndStbStyles()
        {
            var ui = new PlotSettingUI(new ComboBox(), new Label(), new ComboBox(), new ComboBox(), new ComboBox());
            ui.LoadDatabase(Open("B.dwg").Database);
            // A layout's own page setup is listed with its name in parentheses.
            Assert.Contains("(L3)", ui.cbPageSetups.Items.Cast<string>());
            // The first entry is skipped; every other style offered for this drawing is an .stb
            // file.
            Assert.All(ui.cbCtbs.Items.Cast<string>().Skip(1), s => Assert.EndsWith(".stb", s));
            ui.cbPageSetups.SelectedItem = "(L3)";
            // Selecting a page setup moves the plotter combo to that setup's device.
            Assert.Equal("Office Printer", ui.cbPlotters.SelectedItem);
        }

        [Fact]
        public void OverridesShownWithoutExtensionsAreAppliedWithTheirFullNames()
        {
            var ui = new PlotSettingUI(new ComboBox(), new Label(), new ComboBox(), new ComboBox(), new ComboBox())
            { drop_ctb_in_stylename = true, drop_pc3_in_plottername = true };
            ui.LoadDatabase(Open("B.dwg").Database);
            // A second drawing is loaded over the first, and its colour styles are listed with the
            // .ctb dropped.
            ui.LoadDatabase(Open("A.dwg").Database);
            Assert.Contains("grayscale", ui.cbCtbs.Items.Cast<string>());

            // Only a style is chosen; the paper list stays empty until a plotter is picked.
            ui.cbCtbs.SelectedItem = "monochrome";
            PlotSettings ps = NewSettings("Office Printer", "A4");
            ui.ApplyAlts(ps);
            // ApplyAlts puts the .ctb extension back on the displayed style name.
            Assert.Equal("monochrome.ctb", ps.CurrentStyleSheet);

            ui.cbPlotters.SelectedItem = "DWG To PDF";
            ui.ApplyAlts(ps);
            // Likewise .pc3 is restored on the plotter name once a plotter is chosen.
            Assert.Equal("DWG To PDF.pc3", ps.PlotConfigurationName);
        }
    }
}
