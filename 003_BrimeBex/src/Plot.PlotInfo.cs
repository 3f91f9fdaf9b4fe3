using System.Runtime.CompilerServices;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.PlottingServices;

[assembly: InternalsVisibleTo("CsTests")]

namespace BrimeBex
{
    public static partial class Plot
    {
        /// <summary>
        /// Makes the settings' plotter the current configuration and returns a validated PlotInfo that
        /// plots the current layout with ps as override settings (the caller passes no layout).
        /// </summary>
        static PlotInfo _PlotConfig_And_PlotInfo(PlotSettings ps, Transaction tran, Layout layout, List<string> PlotResultsColl)
        {
            PlotConfigManager.SetCurrentConfig(ps.PlotConfigurationName);
            var pi = new PlotInfo();
            pi.Layout = LayoutManager.Current.GetLayoutId(LayoutManager.Current.CurrentLayout);
            pi.OverrideSettings = ps;
            var piv = new PlotInfoValidator { MediaMatchingPolicy = MatchingPolicy.MatchEnabled };
            piv.Validate(pi);
            PlotResultsColl?.Add("Layout: " + ((Layout)tran.GetObject(pi.Layout, OpenMode.ForRead)).LayoutName);
            return pi;
        }
    }
}
