/*
 * Drives Windows Forms combo boxes for picking an AutoCAD page setup and overriding its plotter,
 * paper size and plot style. A drawing or database is loaded into mPlots and listed in the
 * page-setup combo. Choosing a setup pushes its plotter, paper and style into the other combos,
 * and choosing a plotter refills the paper list while trying to carry the previous paper over.
 * Index 0 of every combo is a top value meaning keep the original. SelectedPlotSetting copies the
 * chosen setup, and ApplyAlts writes the non-top choices into it.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using System.Collections.Specialized;




namespace BrimeBex
{
    public class PlotSettingUI:IDisposable
    {
        public ComboBox cbPageSetups;
        Label message;
        public ComboBox cbPlotters;
        /// <summary>
        /// The plotter handler compares against this index to skip repeat events, and the paper
        /// refresh reads it as the previous plotter.
        /// </summary>
        int lastPlotterSelectedIndex = 0;
        public ComboBox cbCtbs;
        public ComboBox cbPaperSizes;
        public List<PlotSettings> mPlots;
        /// <summary>
        /// Device names as the validator reports them, keeping any ".pc3" suffix that the combo
        /// text may have dropped.
        /// </summary>
        public StringCollection plotternames;
        public bool NoLayoutAsPlotSettings;
        public delegate void GetPapersizes_Event(string PlotterName,ref List<string> localPaperSizes,ref List<string> Papersizes);
        public delegate void ComboPapersItemsChanged();
        bool disposed = false;

        /// <summary>
        /// Shared by every instance; when set, it replaces the built-in top-entry text of each
        /// combo.
        /// </summary>
        public static string defaultTopValue = null;
        
        string topvalue_ctb;
        string topvalue_plotter;
        string topvalue_papersize;
        string topvalue_pagesetup;

        /// <summary>
        /// Like-patterns filtering the listed names: null shows every name and an empty list shows
        /// none.
        /// </summary>
        public List<string> validStyleNameWildcards;
        public List<string> validPaperSizeWildcards;
        public List<string> validPlotterNameWildcards;

        /// <summary>
        /// When set, ".pc3" and style extensions are stripped from the shown names and restored
        /// before the names reach the plot settings.
        /// </summary>
        public bool drop_pc3_in_plottername;
        public bool drop_ctb_in_stylename;
        /// <summary>
        /// True when the style combo holds STB names; used to skip rebuilds and to resolve trimmed
        /// style names.
        /// </summary>
        bool stbloaded;

        public bool PageSetupForModel = true;
        public bool PageSetupForLayout = true;


        public PlotSettingUI(ComboBox icbPageSetup,Label iPlotInfo,ComboBox icbStyles, ComboBox icbPapers, ComboBox icbPlotters = null)
        {

            cbPageSetups = icbPageSetup;
            message = iPlotInfo;
            cbCtbs = icbStyles;
            cbPaperSizes = icbPapers;
            cbPlotters = icbPlotters;

            

            // Missing controls are replaced by detached ones, so the rest of the class never needs
            // null checks on them.
            if (cbCtbs == null)
            {
                cbCtbs = new ComboBox();
            }
            if (cbPageSetups == null)
            {
                cbPageSetups = new ComboBox();
            }
            if (cbPaperSizes == null)
            {
                cbPaperSizes = new ComboBox();
            }
            if (cbPlotters == null)
            {
                cbPlotters = new ComboBox();
            }
            if (message == null)
            {
                message = new Label();
            }

            // DropDownList blocks typed text, so every selection is a listed item.
            cbPaperSizes.DropDownStyle = ComboBoxStyle.DropDownList;
            cbPlotters.DropDownStyle = ComboBoxStyle.DropDownList;
            cbCtbs.DropDownStyle = ComboBoxStyle.DropDownList;
            cbPageSetups.DropDownStyle = ComboBoxStyle.DropDownList;

            cbPageSetups.SelectedIndexChanged += new System.EventHandler(this.cbPageSetups_SelectedIndexChanged);
            cbPaperSizes.SelectedIndexChanged += new System.EventHandler(this.cbPaperSizes_SelectedIndexChanged);
            cbPlotters.SelectedIndexChanged += new System.EventHandler(this.cbPlotters_SelectedIndexChanged);
            cbCtbs.SelectedIndexChanged += new System.EventHandler(this.cbCtbs_SelectedIndexChanged);
            


            // An exception from the first CTB load is swallowed, so construction succeeds,
            // possibly with an empty style combo.
            try
            {
                SetSTB_CTB(false);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Rebuilds the style list with either STB (true) or CTB (false) names. The kind last
        /// loaded is kept, as the names may have had their extension dropped.
        /// With fewer than two items the list is always rebuilt.
        /// </summary>
        public void SetSTB_CTB(bool stbflag)
        {
            if((cbCtbs.Items.Count>=2)&&(stbloaded==stbflag))
            {
                return; // os não mudou
            }


            // With drop_ctb_in_stylename, the text before the first dot is shown, so "mono.ctb"
            // becomes "mono".
            String[] stylenames = Plot.GetPlotStyleNames(stbflag);
            stbloaded = stbflag;
            cbCtbs.Items.Clear();
            AddCtbTopValue();
            foreach (string s in stylenames)
            {
                if(wildcard_allow_style(s))
                if (s.Contains(".")&&drop_ctb_in_stylename)
                {
                    cbCtbs.Items.Add(s.Substring(0, s.IndexOf(".")));
                }
                else
                {
                    cbCtbs.Items.Add(s);
                }
            }
            cbCtbs.SelectedIndex= 0;

        }

        /// <summary>
        /// Returns false when the drawing cannot be opened or read and reports the error in a
        /// message box instead of throwing. An empty path clears the lists.
        /// </summary>
        public bool LoadDrawing(string dwgpath)
        {
            if (Disposed)
            {
                throw new Exception("PlotSetting UI is disposed");
            }
            if (dwgpath == "")
            {
                mPlots = new List<PlotSettings>();
                UpdatePageSetupList(true);
            }
            else
            {
                Document LockingDocument= null;
                Database Database;
                try
                {
                    // When LockingDocument comes back set, that document stays locked while its
                    // database is read, and the lock is released on both the success and the error
                    // path.
                    Database= Commons1.OpenDwgAsHiddenDatabase(dwgpath,ref LockingDocument);
                }
                catch (Exception Exception)
                {
                    MessageBox.Show("Can not open drawing: "+dwgpath+Environment.NewLine+"Error: " +Exception.Message,"Load Page Setups");
                    LoadDatabase(null);
                    return false;
                }
                DocumentLock DocumentLock = null;
                if(LockingDocument!=null)
                {
                    DocumentLock=LockingDocument.LockDocument();
                }
                try
                {
                    LoadDatabase(Database);
                }
                catch(Exception Exception)
                {
                    if (LockingDocument != null)
                    {
                        DocumentLock.Dispose();
                    }
                    MessageBox.Show("Error loading pagesetups from database: " +Exception.Message);
                    return false;
                }
                if (LockingDocument != null)
                {
                    DocumentLock.Dispose();
                }
            }
            return true;
        }
        /// <summary>
        /// Null clears the page-setup list. Otherwise the style combo is switched to match the
        /// database's STB or CTB kind before its page setups are read.
        /// </summary>
        public void LoadDatabase(Database db)
        {
            if (Disposed)
            {
                throw new Exception("PlotSetting UI is disposed");
            }
            if (db == null)
            {
                mPlots = new List<PlotSettings>();
                UpdatePageSetupList(true);
                return;
            }
            bool stb = false;
            stb = Plot.IsSTB(db);
            SetSTB_CTB(stb);
            mPlots = Plot.GetPlotSettings(db, NoLayoutAsPlotSettings);
            UpdatePageSetupList();
        }

        public void UpdateModelTypeChanged()
        {
            UpdatePageSetupList();
        }

        /// <summary>
        /// Despite its name, a true flag reloads the plotters only when the plotter list is empty,
        /// while false always reloads them.
        /// </summary>
        private void UpdatePageSetupList(bool force_upload_plotter=true)
        {
            cbPageSetups.Items.Clear();
            AddPageSetupTopValue();
            // Index 0 is set on a just-cleared list, so the change handler fires and propagates
            // the top entry.
            cbPageSetups.SelectedIndex = 0;
            message.Text="";
            if (mPlots!=null)
            {
                // The order is top value, model setups, separator, then layout setups. The
                // separator appears whenever both kinds are enabled and mPlots is not empty, so
                // setups A (model) and L1 (layout) give top, A, separator, L1.
                if(PageSetupForModel)
                foreach (PlotSettings ps in mPlots)
                {
                    if (ps.ModelType == true)
                    {
                        cbPageSetups.Items.Add(ps.PlotSettingsName);
                    }
                }
                if((PageSetupForModel)&&(PageSetupForLayout)&&(mPlots.Count>0))
                cbPageSetups.Items.Add("----------------------");
                if (PageSetupForLayout)
                foreach (PlotSettings ps in mPlots)
                {
                    if (ps.ModelType == false)
                    {
                        cbPageSetups.Items.Add(ps.PlotSettingsName);
                    }
                }
            }
            if ((!force_upload_plotter)||(cbPlotters.Items.Count <= 0))
            {
                PlotSettingsValidator psv = PlotSettingsValidator.Current;
                cbPlotters.Items.Clear();
                // A failure to read devices is ignored, and the previously stored plotternames are
                // used.
                try
                {
                    plotternames=psv.GetPlotDeviceList();
                }
                catch
                {

                }
                AddPlotterTopValue();
                foreach (String plotter in plotternames)
                {
                    string localplotter = plotter;
                    // The filter sees the full device name, which may then be shortened.
                    if (wildcard_allow_plottername(ref localplotter))
                    {
                        cbPlotters.Items.Add(localplotter);
                    }
                }
                // Nothing is selected after the clear, so -1 is recorded and the next selection of
                // any index counts as a change.
                lastPlotterSelectedIndex = cbPlotters.SelectedIndex;
            }
            // The index is already 0, so no event fires here; the explicit call makes the other
            // combos follow the selection.
            cbPageSetups.SelectedIndex = 0;
            this.SelectedPageSetupPropagateToOthers();
        }

        /// <summary>
        /// Picking the separator moves the selection to the next entry, which re-raises this
        /// handler. Names shorter than five characters make Substring throw, and the catch lets
        /// propagation still run.
        /// </summary>
        protected virtual void cbPageSetups_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if ((cbPageSetups.SelectedItem != null) && (cbPageSetups.SelectedItem.ToString().Substring(0, 5) == "-----"))
                {
                    cbPageSetups.SelectedIndex = cbPageSetups.SelectedIndex + 1;
                }
            }
            catch
            { }
            this.SelectedPageSetupPropagateToOthers();
        }

        protected virtual void cbPlotters_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lastPlotterSelectedIndex == cbPlotters.SelectedIndex)
            {
                return;
            }
            // The paper refresh must run before the index is recorded, because it reads
            // lastPlotterSelectedIndex as the previous plotter.
            UpdatePaperSizeForSelectedPlotter();
            lastPlotterSelectedIndex = cbPlotters.SelectedIndex;
        }

        /// <summary>
        /// Copies the selected setup's plotter, paper and style into the other combos and writes a
        /// summary to the label; index 0 only clears the label. The plotter is selected first so
        /// that its handler refills the paper list before the paper is looked up.
        /// </summary>
        private void SelectedPageSetupPropagateToOthers()
        {
            message.Text = "";
            if (cbPageSetups.SelectedIndex > 0)
            {
                PlotSettings ps = null;
                // The first exact name match is used. The separator matches nothing and is
                // reported as not found.
                foreach (PlotSettings psi in mPlots)
                {
                    if (psi.PlotSettingsName == cbPageSetups.SelectedItem.ToString())
                    {
                        ps = psi;
                        break;
                    }
                }
                if (ps == null)
                {
                    message.Text = "Page Setup not found.";
                    return;
                }
                message.Text = "Plotter: " + ps.PlotConfigurationName + Environment.NewLine;

                string plottername=ps.PlotConfigurationName;
                // With the drop flag set, "Office.pc3" (suffix matched case-insensitively) is
                // looked up as "Office".
                if(drop_pc3_in_plottername&&plottername.ToLower().EndsWith(".pc3")){
                    plottername = plottername.Substring(0, plottername.Length - 4);
                }
                try
                {
                    SelectValueAtCombo(cbPlotters, plottername);
                }
                catch
                {

                }
                string papersize = Plot.GetPapersizeLocale(ps.CanonicalMediaName, ps);
                // If the plotter is missing, the plotter combo falls back to the top value and
                // only the paper is reported. If the paper has no local name, its canonical name
                // is reported instead.
                if ((cbPlotters.SelectedItem == null) || (cbPlotters.SelectedItem.ToString() != plottername))
                {
                    message.Text = message.Text + "(Plotter not found)" + Environment.NewLine;
                    cbPlotters.SelectedIndex = 0;
                    if(papersize!="" )
                    message.Text = message.Text+ "Paper size: " + papersize + Environment.NewLine;
                }
                else if (papersize == "")
                {
                    message.Text = message.Text + "Paper not found: " + ps.CanonicalMediaName + Environment.NewLine;
                }
                else
                {
				// seleciona o combobox da papersize correta, ou calcula a papersize mais próxima
                SelectValueAtCombo(cbPaperSizes, papersize);

                if ((cbPaperSizes.SelectedItem == null) || (cbPaperSizes.SelectedItem.ToString().ToUpper() != papersize.ToUpper()))
                {
                    string tsimilar = Plot.FindSimilarPapersizes(ps, ps.PlotConfigurationName);
                    message.Text = message.Text + "Paper size: " + papersize + Environment.NewLine;
                    if ((tsimilar == "") || (tsimilar == null))
                    {
                        message.Text = message.Text + "<!> Can not find any close paper size." + Environment.NewLine;
                    }
                    else
                    {
                        message.Text = message.Text + "(Paper size not found. The closest one is used)" + Environment.NewLine;

                        SelectValueAtCombo(cbPaperSizes, Plot.GetPapersizeLocale(tsimilar, ps));
                    }
                }
                else
                {
                    message.Text = message.Text + "Paper size: " + papersize + Environment.NewLine;
                }

                }
                // The style is tried by its full name and then by its trimmed name, so it is found
                // in whichever form the list holds; if neither matches, the previous selection
                // stays.
                SelectValueAtCombo(cbCtbs, ps.CurrentStyleSheet);
                string ctbfixed = ps.CurrentStyleSheet;
                if (ctbfixed.Contains(".") && drop_ctb_in_stylename)
                {
                    ctbfixed = ctbfixed.Substring(0, ctbfixed.IndexOf("."));
                }
                SelectValueAtCombo(cbCtbs, ctbfixed);

                message.Text = message.Text + "Plot Style: " + ps.CurrentStyleSheet;
            }
            lastPlotterSelectedIndex = cbPlotters.SelectedIndex;
        }

        /// <summary>
        /// Lets a subscriber supply the paper list for a plotter; leaving the local list null makes
        /// the class fall back to Plot.GetPapersizes.
        /// </summary>
        public event GetPapersizes_Event GetPaperSizes;
        /// <summary>
        /// Raised once the paper combo is refilled and set to its top entry, before any earlier
        /// paper is carried over.
        /// </summary>
        public event ComboPapersItemsChanged ComboPaperSizesNewlyPopulated;
        private void UpdatePaperSizeForSelectedPlotter()
        {
            String keptpapername = "";
            // Only a real paper is remembered for carrying over, never the top value.
            if (cbPaperSizes.SelectedIndex > 0)
            {
                keptpapername = cbPaperSizes.SelectedItem.ToString();
            }


            cbPaperSizes.Items.Clear();
            // With no plotter selected, the paper combo stays empty, without even a top value.
            if (cbPlotters.SelectedItem == null)
            {
                return;
            }
            string plottername = cbPlotters.SelectedItem.ToString();
            if (drop_pc3_in_plottername && !plotternames.Contains(plottername))
            {
                plottername = plottername + ".pc3";
            }

            // The top plotter entry gets only the top paper entry, unless its text is itself a
            // device name.
            if ((cbPlotters.SelectedIndex > 0) || (plotternames.Contains(plottername)))
            {
                List<string> localpapersizes = null;
                List<string> papersizes = null;
                try
                {
                    if (GetPaperSizes != null)
                    {
                        GetPaperSizes(plottername, ref localpapersizes, ref papersizes);
                    }
                    if (localpapersizes == null)
                        Plot.GetPapersizes(plottername, ref localpapersizes);

                    // Re-enables the combo in case an earlier error disabled it.
                    cbPaperSizes.Enabled = true;
                    AddPapersizeTopValue();
                    foreach (string papersizename in localpapersizes)
                    {
                        if (wildcard_allow_papersize(papersizename))
                        {
                            cbPaperSizes.Items.Add(papersizename);
                        }
                    }
                    cbPaperSizes.SelectedIndex = 0;
                    if (ComboPaperSizesNewlyPopulated != null)
                    {
                        ComboPaperSizesNewlyPopulated();
                    }
                    // The kept local paper name becomes a canonical media name on settings for the
                    // previous plotter, is matched to the nearest paper of the new plotter, and is
                    // turned back into a local name on settings bound to that plotter. Errors in
                    // the first step leave nsimilar empty and the top entry selected.
                    if (lastPlotterSelectedIndex > 0 && keptpapername != "")
                    {
                        PlotSettings ips = null;
                        string olddevicename = cbPlotters.Items[lastPlotterSelectedIndex] as string;
                        if (drop_pc3_in_plottername && !plotternames.Contains(olddevicename))
                        {
                            olddevicename = olddevicename + ".pc3";
                        }
                        PlotSettingsValidator psv = PlotSettingsValidator.Current;
                        string nsimilar = "";
                        try
                        {
                            ips = Plot.NewPlotSettings(false, null, olddevicename);
                            keptpapername = Plot.GetPapersizeMediaName(keptpapername, ips);

                            psv.SetCanonicalMediaName(ips, keptpapername);
                            nsimilar = Plot.FindSimilarPapersizes(ips, plottername);
                        }
                        catch
                        {   
                        }
                        try
                        {

                            if (nsimilar != "")
                            {
                                PlotSettings newDeviceSettings = Plot.NewPlotSettings(false, null, null);
                                psv.SetPlotConfigurationName(newDeviceSettings, plottername, null);
                                nsimilar = Plot.GetPapersizeLocale(nsimilar, newDeviceSettings);
                                SelectValueAtCombo(cbPaperSizes, nsimilar);
                            }
                        }
                        catch (Exception ex)
                        {
                            AnotherPlotterIsProblematic(ex);
                        }
                    }
                    else
                    {
                        cbPaperSizes.SelectedIndex = 0;
                    }
                }
                catch (Exception ex)
                {
                    AnotherPlotterIsProblematic(ex);
                }
            }
            else
            {
                AddPapersizeTopValue();
                cbPaperSizes.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Leaves a single disabled error item; the next successful refill re-enables the combo.
        /// </summary>
        private void AnotherPlotterIsProblematic(Exception ex)
        {
            cbPaperSizes.Items.Clear();
            cbPaperSizes.Items.Add("Plotter error: " + ex.Message);
            cbPaperSizes.SelectedIndex = 0;
            cbPaperSizes.Enabled = false;
        }

        // apply alternatives and go
        public virtual void ApplyAlts(PlotSettings ps)
        {
            if (Disposed)
            {
                throw new Exception("PlotSetting UI is disposed");
            }
            
            // Applies plotter, style and paper in that order, then restores the original paper
            // units and adjusts rotation. The original values captured here serve the fallbacks
            // and the orientation check.
            PlotSettingsValidator psv= PlotSettingsValidator.Current;
            string plotterName = ps.PlotConfigurationName;
            string mediaName = ps.CanonicalMediaName;
            PlotPaperUnit ori_Units = ps.PlotPaperUnits;
            Autodesk.AutoCAD.Geometry.Point2d oripapersize = ps.PlotPaperSize;
            

            try{
                // Any failure to open ps for write is ignored, and the changes are still
                // attempted.
                ps.UpgradeOpen();
            }
            catch(Exception)
            {
            }
            try
            {
                if (cbPlotters.SelectedIndex > 0)
                {
                    plotterName = cbPlotters.SelectedItem.ToString();
                    // Combo entries may have had ".pc3" dropped, so the suffix is added back.
                    if (drop_pc3_in_plottername && !plotternames.Contains(plotterName))
                    {
                        plotterName = plotterName + ".pc3";
                    }
                    // With no paper chosen, the nearest paper for the new plotter is passed along
                    // with it. Otherwise the plotter is set without media, and the chosen paper is
                    // applied below.
                    if (cbPaperSizes.SelectedIndex <= 0)
                    {
                        mediaName = Plot.FindSimilarPapersizes(ps, plotterName);
                        psv.SetPlotConfigurationName(ps, plotterName, mediaName);
                    }
                    else
                    {
                        psv.SetPlotConfigurationName(ps, plotterName, null);
                        mediaName = ps.CanonicalMediaName;
                    }
                }
                if (cbCtbs.SelectedIndex > 0)
                {
                    string style = cbCtbs.SelectedItem.ToString();
                    // A name shown without its extension is matched back to the full style name.
                    if (drop_ctb_in_stylename)
                    {
                        // For example, "mono" resolves to the first listed name of the loaded kind
                        // that equals it or starts with "mono.", such as "mono.ctb".
                        style = Array.Find(Plot.GetPlotStyleNames(stbloaded), x => x == style || x.StartsWith(style + ".")) ?? style;
                    }
                    psv.SetCurrentStyleSheet(ps, style);
                }
                if (cbPaperSizes.SelectedIndex > 0)
                {
                    mediaName = cbPaperSizes.SelectedItem.ToString();
                    // The combo shows local paper names, but the validator needs the canonical
                    // media name.
                    mediaName = Plot.GetPapersizeMediaName(mediaName, ps);
                    psv.SetCanonicalMediaName(ps, mediaName);
                }

                // Undo dubious Plotter behaviour
                try
                {
                    psv.SetPlotPaperUnits(ps, ori_Units);
                }

                catch
                {

                }
                // If the paper's longer side switched between X and Y, the rotation moves one step
                // within its pair: 0 to 90, 180 to 270, 90 to 0, 270 to 180. This relies on the
                // PlotRotation members being consecutive values.
                if (ps.PlotPaperSize.X > ps.PlotPaperSize.Y != oripapersize.X > oripapersize.Y)
                {
                    if ((ps.PlotRotation == PlotRotation.Degrees000)||
                        (ps.PlotRotation == PlotRotation.Degrees180)
                        )
                    { psv.SetPlotRotation(ps, ps.PlotRotation + 1); }
                    else
                    { psv.SetPlotRotation(ps, ps.PlotRotation - 1); }
                }
           
            }
            catch (System.Exception ex)
            { throw new System.Exception("Apply Alts fails: " + ex.Message); }

        }

        /// <summary>
        /// Errors from building the settings come back as text, and a null result yields the
        /// placeholder text.
        /// </summary>
        public String SelectedPlotSettingDescription()
        {
            PlotSettings ps= null;
			try{
			 ps = SelectedPlotSetting(true);
			}
			catch(Exception ex){
			    return "Error: "+ex.Message;
			}
            if (ps == null)
            {
                return "<Use Original Page Setup Of The Unspecified Layout To Be Plotted. Apply Alternative Later>";
            }
            string desp = "Plotter: " + ps.PlotConfigurationName + Environment.NewLine;
            desp = desp + "Paper: " + ps.CanonicalMediaName + Environment.NewLine;
            desp = desp + "Style: " + ps.CurrentStyleSheet + Environment.NewLine;
            desp = desp + "---------------------------------------------------" + Environment.NewLine;
            try
            {
                desp = desp + "Plot to file: " + Plot.IsPlotToFile(ps).ToString() + Environment.NewLine;
            }
            catch(Exception Exception)
            {
                desp = desp + "Plot to file: " + Exception.Message + Environment.NewLine;
            }
            desp = desp + "Model Type: " + ps.ModelType.ToString() + Environment.NewLine;

            return desp;

        }
        /// <summary>
        /// Returns a new PlotSettings for the current drawing, copied from the selected setup and
        /// optionally passed through ApplyAlts, so the entries in mPlots stay unchanged. Returns
        /// null for the top entry or for a name with no match.
        /// </summary>
        public PlotSettings SelectedPlotSetting(bool ApplyAlternatives=false)
        {
            string selecteditem =  cbPageSetups.SelectedItem.ToString();
            if (cbPageSetups.SelectedIndex == 0)
            {
                return null;
            }

            Database ThisDatabase = Commons1.ThisDatabase();
            foreach (PlotSettings pageSetup in mPlots)
            {
                if (pageSetup.PlotSettingsName == selecteditem)
                {
                    PlotSettings plotsetting = Plot.NewPlotSettings(pageSetup.ModelType, ThisDatabase , null);
                    plotsetting.CopyFrom(pageSetup);
                    if (ApplyAlternatives)
                    {
                        ApplyAlts(plotsetting);
                        return plotsetting;
                    }
                    else
                    {
                        return plotsetting;
                    }
                }
            }
            return null;
        }

        public void LoadFromText() {
        }
        public string SaveToText() 
        {
            return "";
       }

        /// <summary>
        /// Dispose only sets this flag. LoadDrawing, LoadDatabase and ApplyAlts throw once it is
        /// set, but the handlers stay attached and the controls are not disposed.
        /// </summary>
        public bool Disposed
        {
            get
            {
                return this.disposed;
            }
        }
        public void Dispose()
        {
            disposed = true;
        }

        /// <summary>
        /// Selects the first exact, case-sensitive match from index 1 on, skipping the top value;
        /// with no match the selection is unchanged.
        /// </summary>
        private void SelectValueAtCombo(ComboBox combo, String Value)
        {
            for (int index = 1; index < combo.Items.Count; index++)
            {
                if (combo.Items[index].ToString() == Value)
                {
                    combo.SelectedIndex = index;
                    return;
                }
            }
        }

        /// <summary>
        /// Like matching with CompareMethod.Text is case-insensitive and accepts patterns such as *
        /// and ?.
        /// </summary>
        bool wildcard_allow_style(String item)
        {   
            if(validStyleNameWildcards==null)
            {
                return true;
            }
            foreach(string wildcard in validStyleNameWildcards)
            if (Microsoft.VisualBasic.CompilerServices.LikeOperator.LikeString(item,wildcard,Microsoft.VisualBasic.CompareMethod.Text))
            {
                return true;
            }
            return false;
        }
        bool wildcard_allow_papersize(String item)
        {
            if (validPaperSizeWildcards == null)
            {
                return true;
            }
            foreach (string wildcard in validPaperSizeWildcards)
                if (Microsoft.VisualBasic.CompilerServices.LikeOperator.LikeString(item, wildcard, Microsoft.VisualBasic.CompareMethod.Text))
                {
                    return true;
                }
            return false;
        }
        /// <summary>
        /// The pattern is tested before ".pc3" is dropped, so "*.pc3" still matches; the shortened
        /// name is returned through item.
        /// </summary>
        bool wildcard_allow_plottername(ref String item)
        {
            bool ret=wildcard_generic(item, validPlotterNameWildcards);

            if (drop_pc3_in_plottername && item.ToLower().EndsWith(".pc3"))
            {
                item= item.Substring(0, item.Length - 4);
            }


            return ret;
        }
        bool wildcard_generic(String item,List<string> validnames)
        {
            if (validnames == null)
            {
                return true;
            }
            foreach (string wildcard in validnames)
                if (Microsoft.VisualBasic.CompilerServices.LikeOperator.LikeString(item, wildcard, Microsoft.VisualBasic.CompareMethod.Text))
                {
                    return true;
                }
            return false;
        }

        protected virtual void cbCtbs_SelectedIndexChanged(object sender, EventArgs e)
        {
        }
        protected virtual void cbPaperSizes_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The top-entry text comes from, in order of priority, the combo's own top value, the
        /// shared defaultTopValue, then a built-in phrase; the other three combos follow the same
        /// rule.
        /// </summary>
        private void AddCtbTopValue()
        {
            if (topvalue_ctb != null)
            {
                cbCtbs.Items.Add(topvalue_ctb);
            }
            else
                if (defaultTopValue == null)
                {
                    cbCtbs.Items.Add("<Use original style>");
                }
                else
                {
                    cbCtbs.Items.Add(defaultTopValue);
                }
        }
        private void AddPapersizeTopValue()
        {
            if (topvalue_papersize != null)
            {
                cbPaperSizes.Items.Add(topvalue_papersize);
            }
            else
                if (defaultTopValue == null)
                {
                    cbPaperSizes.Items.Add("<Use original Papersize>");
                }
                else
                {
                    cbPaperSizes.Items.Add(defaultTopValue);
                }
        }
        private void AddPlotterTopValue()
        {
            if (topvalue_plotter != null)
            {
                cbPlotters.Items.Add(topvalue_plotter);
            }
            else
                if (defaultTopValue == null)
                {
                    cbPlotters.Items.Add("<Use original plotter>");
                }
                else
                {
                    cbPlotters.Items.Add(defaultTopValue);
                }
        }
        private void AddPageSetupTopValue()
        {
            if (topvalue_pagesetup != null)
            {
                cbPageSetups.Items.Add(topvalue_pagesetup);
            }
            else
                if (defaultTopValue == null)
                {
                    cbPageSetups.Items.Add("<Use Original Page Setup>");
                }
                else
                {
                    cbPageSetups.Items.Add(defaultTopValue);
                }
        }
    }
}
