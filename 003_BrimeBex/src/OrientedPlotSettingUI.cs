/*
 * Adds an optional forced orientation and top-entry relabelling to the page-setup combo
 * controller. ApplyAlts lets the base class apply the chosen plotter, paper and style first. It
 * then changes the rotation by a quarter step when the resulting orientation differs from
 * OriPortrait. The change handlers forward to the base so its refresh chain keeps working.
 */
using System;
using System.Windows.Forms;

using Autodesk.AutoCAD;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;




namespace BrimeBex 
{
    public class OrientedPlotSettingUI : PlotSettingUI
    {
        /// <summary>
        /// True asks for portrait, false for landscape, and null keeps whatever orientation the
        /// base adjustments produce.
        /// </summary>
        public bool? OriPortrait;
        public int NumberOfCopies=1;
        public OrientedPlotSettingUI(ComboBox icbPageSetup, Label iPlotInfo, ComboBox icbStyles, ComboBox icbPapers, ComboBox icbPlotters = null) :
            base(icbPageSetup, iPlotInfo, icbStyles, icbPapers, icbPlotters)
        {
        }
        /// <summary>
        /// Shows the value in item 0, wrapped in parentheses unless it equals defaultTopValue, so
        /// "A3" reads "(A3)". A null value falls back to defaultTopValue, and if that is also null
        /// nothing changes.
        /// </summary>
        public void TopValueUpdateFromSelection(string selectedvalue, ComboBox combo)
        {
            if (selectedvalue == null)
            {
                selectedvalue=PlotSettingUI.defaultTopValue;
            }

            if (selectedvalue!=null&&combo.Items.Count>0)            
            {
                if(selectedvalue!=PlotSettingUI.defaultTopValue)
                {
                    selectedvalue="("+selectedvalue+")";
                }
                if(combo.Items[0].ToString() != selectedvalue)
                combo.Items[0]=selectedvalue;
            }
            
            // For the plotter combo only, the first later item equal to the value after wrapping
            // is selected, which raises the plotter change handler.
            if(combo==cbPlotters)
            if (selectedvalue != null && combo.Items.Count > 0)
            {
                for (int index = 1; index < combo.Items.Count; index++)
                {
                    if (combo.Items[index].ToString() == selectedvalue)
                    {
                        combo.SelectedIndex = index;
                        return;
                    }
                }
            }
        }




        protected override void cbPageSetups_SelectedIndexChanged(object sender, EventArgs e)
        {
            base.cbPageSetups_SelectedIndexChanged(sender,e);
        }
        protected override void cbPlotters_SelectedIndexChanged(object sender, EventArgs e)
        {
            base.cbPlotters_SelectedIndexChanged(sender,e);
        }
        protected override void cbCtbs_SelectedIndexChanged(object sender, EventArgs e)
        {
            base.cbCtbs_SelectedIndexChanged(sender,e);
                }
        protected override void cbPaperSizes_SelectedIndexChanged(object sender, EventArgs e)
        {
            base.cbPaperSizes_SelectedIndexChanged(sender,e);
        }
        public override void ApplyAlts(PlotSettings ps)
        {
            base.ApplyAlts(ps);
            if (OriPortrait != null)
            {
                PlotSettingsValidator psv= PlotSettingsValidator.Current;
                PlotRotation old_PlotRotation = ps.PlotRotation;
                // The rotation changes only when the orientation that Plot.OriPortrait reports for
                // ps differs from the request.
                if (Plot.OriPortrait(ps) != OriPortrait)
                {
                    // Mapping: 0 to 90, 90 to 0, 180 to 90, 270 to 180.
                    switch (old_PlotRotation)
                    {
                        case PlotRotation.Degrees000:
                            psv.SetPlotRotation(ps,PlotRotation.Degrees090);
                            break;
                        case PlotRotation.Degrees090:
                            psv.SetPlotRotation(ps, PlotRotation.Degrees000);
                            break;
                        case PlotRotation.Degrees180:
                            psv.SetPlotRotation(ps, PlotRotation.Degrees090);
                            break;
                        case PlotRotation.Degrees270:
                            psv.SetPlotRotation(ps, PlotRotation.Degrees180);
                            break;
                    }
                }
            }
        }
     }
}
