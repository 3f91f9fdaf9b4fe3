using System.Linq;
using System.Windows.Forms;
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
            Assert.Contains("(L3)", ui.cbPageSetups.Items.Cast<string>());
            Assert.All(ui.cbCtbs.Items.Cast<string>().Skip(1), s => Assert.EndsWith(".stb", s));
            ui.cbPageSetups.SelectedItem = "(L3)";
            Assert.Equal("Office Printer", ui.cbPlotters.SelectedItem);
        }
    }
}
