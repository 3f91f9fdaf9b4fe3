using System;
using System.IO;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;
using CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

// The CAD stand-in keeps its documents in static state, so tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CsTests
{
    /// <summary>Finds the stand-in drawings under tests/data/drawings and opens them; closes all after each test.</summary>
    public abstract class DrawingTest : IDisposable
    {
        protected DrawingTest() { BrimeBex.Plot.IsActivated = true; }

        public static string DataPath(string name)
        {
            for (var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); dir != null; dir = dir.Parent)
            {
                string p = Path.Combine(dir.FullName, "tests", "data", "drawings", name);
                if (File.Exists(p)) return p;
            }
            throw new FileNotFoundException(name);
        }

        protected static Document Open(string name) => CoreApp.DocumentManager.Open(DataPath(name), false);

        protected static PlotSettings NewSettings(string device, string media)
        {
            var ps = new PlotSettings(false);
            PlotSettingsValidator.Current.SetPlotConfigurationName(ps, device, media);
            return ps;
        }

        public void Dispose()
        {
            CoreApp.DocumentManager.CloseAll();
            BrimeBex.Plot.IsActivated = false;
        }
    }
}
