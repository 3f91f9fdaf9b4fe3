/*
 * Wraps AutoCAD's plotting API to list page setups and plot style sheets, map between canonical
 * and locale paper names, copy plot settings between model and layout types, and run a
 * single-sheet plot to a device or a file. The static IsActivated flag gates both NewPlotSettings
 * and RunPlot, so Activate must succeed before those produce anything. RunPlot drives a fixed
 * sequence: it aligns the settings with the current layout type, snaps the paper to the plotter's
 * closest size, decides whether output goes to a file, checks the target path, waits for any
 * running plot to end and then steps a publish engine through one page. Two static dictionaries
 * cache paper-name lookups in both directions, keyed by plotter, until GetPapersizes_ClearSaveData
 * replaces them. Most validator calls that fail are caught and skipped, while device, style sheet
 * and alternate-setting failures are rethrown as exceptions with a message naming the value.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.PlottingServices;
namespace BrimeBex
{
    /// <summary>
    /// CLASS for Plot
    /// </summary>
    public static partial class Plot
    {
        /// <summary>
        /// Starts false and is set only by Activate. While it is false, NewPlotSettings returns
        /// null and RunPlot returns false before plotting.
        /// </summary>
        internal static bool IsActivated = false;

        /// <summary>
        /// Sets the flag only when the argument matches the fixed string exactly. A non-matching
        /// call does not reset an earlier activation.
        /// </summary>
        public static void Activate(string Password)
        {
            if (Password=="<ACTIVATION_PASSWORD>")
            {
                IsActivated= true;
            }

        }
        /// <summary>
        /// Check the database is STB mode or CTB mode
        /// </summary>
        /// <param name="db"></param>
        /// <returns>True if STB</returns>
        public static bool IsSTB(Database db=null)
        {
            // When no database is given, or it is the current drawing, the answer comes from the
            // system variable rather than the database object.
            if (db == null|| db== Commons1.ThisDatabase())
            {
                try
                {
                    // PSTYLEMODE is 1 for color-dependent (CTB) mode, so any other value counts as
                    // STB. If the variable cannot be read, the result is CTB (false).
                    return Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("PSTYLEMODE").ToString()!="1";
                }
                catch
                {
                    return false;
                }
            }
            else
            {
                // PlotStyleMode is true for color-dependent mode, so it is negated to mean STB.
                return !db.PlotStyleMode;
            }
        }

        /// <summary>
        /// Get the list of plot style names
        /// </summary>
        /// <param name="stb">true to return STB file names , false for CTB</param>
        /// <returns>Arrary of strings</returns>
        public static string[] GetPlotStyleNames(bool stb=false)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            List<string> nms = new List<string>();
            foreach ( string x in  psv.GetPlotStyleSheetList())
            {
                // The extension test is compared with the flag. With stb false, every name not
                // ending in .STB is kept, which includes .CTB files. With stb true, only .STB
                // names are kept.
                if (x.ToUpper().EndsWith(".STB")==stb)
                nms.Add(x);    
            }
            return nms.ToArray();
        }

        public static bool PlotIsInProcess()
        {
            return (PlotFactory.ProcessPlotState != ProcessPlotState.NotPlotting);
        }

        /// <summary>
        /// Get plot settings list from a database
        /// </summary>
        /// <param name="db">Current Database</param>
        /// <param name="nolayouts">True: Only Get settings from plotsetings dictionary (no layouts), False: Add layouts' settings </param>
        /// <param name="nocopy">True: output settings are original, False: output settings are copy of original </param>
        /// <returns></returns>
        public static List<PlotSettings>  GetPlotSettings(Database db,bool nolayouts=false,bool nocopy=false ,Transaction tran =null)
        {
            // Model-space and paper-space entries are gathered separately so that all model-space
            // entries can come first in the result.
            List<PlotSettings> modelSpaceList = new List<PlotSettings>();
            List<PlotSettings> paperSpaceList = new List<PlotSettings>();
            if (db==null)
                return modelSpaceList;

            PlotSettings pageSetup,listed;
            bool newtran=false;
            if (tran==null)
            {
                // A transaction opened here is disposed in the finally block. A transaction passed
                // in by the caller is left open.
                tran = Commons1.NewTrans(db);
                newtran = true;
            }

            AcadDrawing drawing = new AcadDrawing(db,tran);
            try
            {
                Autodesk.AutoCAD.DatabaseServices.DBDictionary dBDictionary = ((Autodesk.AutoCAD.DatabaseServices.DBDictionary)tran.GetObject(drawing.Database.PlotSettingsDictionaryId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead));
                foreach (DBDictionaryEntry item in dBDictionary)
                {
                    // Each named page setup in the plot settings dictionary is opened read-only.
                    pageSetup = (PlotSettings)tran.GetObject(item.Value, OpenMode.ForRead);
                    if (nocopy)
                    {
                        listed = pageSetup;
                    }
                    else
                    {
                        // Unless nocopy is set, a new PlotSettings of the same type receives the
                        // values, so changes made by the caller leave the stored page setup
                        // unchanged.
                        listed = new PlotSettings(pageSetup.ModelType);
                        listed.CopyFrom(pageSetup);
                    }
                    if (listed.ModelType)
                        modelSpaceList.Add(listed);
                    else
                        paperSpaceList.Add(listed);
                }
                if (!nolayouts)
                {
                    // Layouts are added after all named page setups, and each layout is itself a
                    // PlotSettings.
                    foreach (Autodesk.AutoCAD.DatabaseServices.DBDictionaryEntry layoutEntry in drawing.Layouts(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead))
                    {
                        Autodesk.AutoCAD.DatabaseServices.Layout layout = (Autodesk.AutoCAD.DatabaseServices.Layout)tran.GetObject(layoutEntry.Value, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                        if (nocopy)
                        {
                            listed = layout;
                        }
                        else
                        {
                            listed = new PlotSettings(layout.ModelType);
                            listed.CopyFrom(layout);
                            // Wrapping the layout name in parentheses tells layout entries apart
                            // from named page setups in the list. For example, layout "A1" is
                            // listed as "(A1)".
                            listed.PlotSettingsName = "(" + layout.LayoutName + ")";
                        }
                        if (listed.ModelType)
                            modelSpaceList.Add(listed);
                        else
                            paperSpaceList.Add(listed);

                    }

                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // An exception in either loop ends the collection early, and the method returns
                // whatever both lists held at that point.
                if (newtran)
                    tran.Dispose();
            }


            
            // The result lists model-space entries first and paper-space entries after them, each
            // group in dictionary order.
            modelSpaceList.AddRange(paperSpaceList);
            return modelSpaceList;
        }
        /// <summary>
        /// Create a new plotsetting. The DBModel must be invoked by a transaction.
        /// </summary>
        /// <param name="modeltype">true for model, false for layout</param>
        /// <param name="db">The parent database, used to locale measurement: can be null for default location</param>
        /// <param name="Plotter">You can supply the Plotter</param>
        /// <returns></returns>
        public static PlotSettings NewPlotSettings(bool modeltype, Database db=null, string Plotter = null)
        {
            // Returns null when not activated, so callers that use the result right away depend on
            // Activate having run.
            if (!IsActivated)
                return null;
            PlotSettings plotSetting = new PlotSettings(modeltype);
            if (Plotter!=null)
                PlotSettingsValidator.Current.SetPlotConfigurationName(plotSetting, Plotter, null);
            return plotSetting;
        }

        /// <summary>
        /// Return a canonical paper name which closed to ps
        /// </summary>
        /// <param name="ps">Plot Setting object</param>
        /// <param name="PlotterName">Printer Name</param>
        /// <param name="logthis"></param>
        /// <returns></returns>
        public static string FindSimilarPapersizes(PlotSettings ps,string PlotterName ,bool logthis=true)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            string medianame = null;

            PlotSettings ps_test;
            try
            {
                // Creates a scratch settings object on the target plotter so its media list can be
                // listed and tried without touching ps.
                ps_test = Plot.NewPlotSettings(ps.ModelType, null, PlotterName);
            }
            catch (Exception ex)
            {
                // Any failure to create the scratch object is rethrown with the plotter name
                // added.
                throw new Exception("Invalid New PlotSettings with Plotter: " + PlotterName + " : " + ex.Message);
                
            }

            

            medianame = null;
            // The device's lists are refreshed before the canonical media names are read from it.
            psv.RefreshLists(ps_test);

            StringCollection mediaNames = psv.GetCanonicalMediaNameList(ps_test);

            // If the plotter already offers the same canonical name, that name is returned without
            // comparing sizes.
            if (mediaNames.Contains(ps.CanonicalMediaName))
                return ps.CanonicalMediaName;


            double smallest_sofar = -1;
            double err = 0;
            double diag = 0;
            // The paper diagonal sets the tolerance. For a 297 x 210 paper the diagonal is about
            // 363.7, so only sizes within about 90.9 are accepted.
            diag = ps.PlotPaperSize.GetDistanceTo(new Point2d(0, 0));


            foreach (string s in mediaNames)
            {
                try
                {
                    // Each candidate is set on the scratch object so that its paper size can be
                    // read. Candidates the validator rejects are skipped by the empty catch.
                    psv.SetCanonicalMediaName(ps_test, s);
                    // The distance between size vectors is taken both as given and with width and
                    // height swapped, so a portrait candidate can match a landscape original. For
                    // example, 210 x 297 against 297 x 210 gives 0 on the swapped test.
                    err = Math.Min(ps_test.PlotPaperSize.GetDistanceTo(ps.PlotPaperSize), ps_test.PlotPaperSize.GetDistanceTo(new Point2d(ps.PlotPaperSize.Y, ps.PlotPaperSize.X)));
                    // Candidates at or beyond a quarter of the diagonal are ignored. Among the
                    // rest, the smallest distance wins, and the first candidate found wins a tie.
                    if (err < diag / 4)
                    {

                        if (smallest_sofar < 0)
                        {
                            smallest_sofar = err;
                            medianame = s;
                        }
                        else if (smallest_sofar > err)
                        {
                            smallest_sofar = err;
                            medianame = s;
                        }
                    }
                }
                catch
                {
                    
                }
                
                // A match closer than 0.001 counts as exact and ends the search.
                if ((smallest_sofar >= 0) && ( smallest_sofar < 0.001))
                    break;
            }
            // Returns null when no candidate lies within the tolerance.
            return medianame;
        }

        /// <summary>
        /// Cache from "plotter|locale name" to canonical media name, filled by both
        /// GetPapersizeLocale and GetPapersizeMediaName.
        /// </summary>
        static Dictionary<string, string> GetPapersizesMedianames=new Dictionary<string, string>();
        /// <summary>
        /// Cache from "canonical name|plotter" to locale name. Note that the key order is the
        /// reverse of the other cache.
        /// </summary>
        static Dictionary<string, string> GetPapersizesLocaleNames =new Dictionary<string, string>();
        /// <summary>
        /// MUST be called before a GetPapersizes to make sure new lists are generated
        /// </summary>
        public static void GetPapersizes_ClearSaveData()
        {
            // Replaces both caches with empty ones, so later lookups query the validator again.
            GetPapersizesLocaleNames = new Dictionary<string, string>();
            GetPapersizesMedianames = new Dictionary<string, string>();
        }


        /// <summary>
        /// It converts medianame to locale papper name
        /// </summary>
        /// <param name="medianame"></param>
        /// <param name="ps"></param>
        /// <returns></returns>
        public static string GetPapersizeLocale( string medianame, PlotSettings ps)
        {
            string str = "";
            // Including the plotter in the key keeps names from different devices apart.
            string gkey = medianame + "|" + ps.PlotConfigurationName;
            if (GetPapersizesLocaleNames.ContainsKey(gkey))
            {
                return GetPapersizesLocaleNames[gkey];
            }
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            psv.RefreshLists(ps);
            // The locale list is read by index, so lid must stay in step with the position in the
            // canonical list.
            int lid = 0;
            foreach (string s in psv.GetCanonicalMediaNameList(ps))
            {
                if (s == medianame)
                {
                    // Looks up the locale name at the same position as the matching canonical
                    // name.
                    str = psv.GetLocaleMediaName(ps, lid);
                    if (string.IsNullOrEmpty(str))
                    {
                        // When the device has no locale name for the entry, the canonical name
                        // stands in for it.
                        str = medianame;
                    }
                    GetPapersizesLocaleNames[gkey] = str;
                    // Also stores the reverse mapping, so a later GetPapersizeMediaName for this
                    // locale name hits the cache.
                    string gkey2 = ps.PlotConfigurationName + "|" + str;
                    GetPapersizesMedianames[gkey2] = medianame;
                    return str;
                }
                lid++;
            }
            // When the media name is not on the plotter, the result is "" and nothing is cached.
            return str;
        }
        /// <summary>
        /// It gets MediaName from locale name
        /// </summary>
        /// <param name="localname"></param>
        /// <param name="ps"></param>
        /// <returns></returns>
        public static string GetPapersizeMediaName( string localname, PlotSettings ps)
        {
            // Key order is plotter first, matching the reverse entries stored by
            // GetPapersizeLocale.
            string gkey = ps.PlotConfigurationName + "|" + localname;

            if (GetPapersizesMedianames.ContainsKey(gkey))
            {
                return GetPapersizesMedianames[gkey];
            }
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            int lid = 0;
            // Walks the canonical list and compares each position's locale name with the requested
            // one. The first match wins.
            foreach (string s in psv.GetCanonicalMediaNameList(ps))
            {
                if (localname == psv.GetLocaleMediaName(ps, lid))
                {
                    GetPapersizesMedianames[gkey] = s;
                    return s;
                }
                lid++;
            }
            // Returns "" when no locale name matches, and this result is not cached.
            return "";
        }
        /// <summary>
        /// Get list of papper sizes of a plotter: return canonical medianame list and return locale name list
        /// </summary>
        /// <param name="PlotterName"></param>
        /// <param name="localPaperSizes"></param>
        /// <returns></returns>
        public static List<string> GetPapersizes(string PlotterName,ref List<string> localPaperSizes)
        {
            // Throws when there is no current drawing, before any settings object is made.
            if (Commons1.ThisDatabase() == null)
            {
                throw new Exception("No drawing is active. Can not generate a Page Setup.");


            }

            // Builds paper-space settings on the named plotter only to list its media.
            PlotSettings ps = Plot.NewPlotSettings(false, null, PlotterName);
            List<string> mediaNames = new List<string>();
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            try
            {
                psv.RefreshLists(ps);
                var clist = psv.GetCanonicalMediaNameList(ps);

                // The caller's list is replaced by a new one. On return it is parallel to the
                // returned canonical list, index for index.
                localPaperSizes = new List<string>();
                int i = 0;
                localPaperSizes.Clear();
                foreach (string s in clist)
                {
                    
                    mediaNames.Add(s);
                    // Each locale name passes through GetPapersizeLocale, which also fills both
                    // caches.
                    localPaperSizes.Add(GetPapersizeLocale(s, ps));
                    i++;
                }
                
                return mediaNames;
            }
            catch (Exception)
            {
                // Any validator failure returns null, and the locale list may then be partly
                // filled.
                return null;
            }
        }

        
        /// <summary>
        /// Get list of canonical pap sizes and list of loc csale papersizes of a plotter
        /// </summary>
        /// <param name="ps">Supply PltSettings for the plotter to get list for: to make easier to call, ps = Plot.NewPlotSettings with the specified plotter</param>
        /// <param name="localPaperSizes"></param>
        /// <returns></returns>
        public static List<string> GetPapersizes(PlotSettings ps, ref List<string> localPaperSizes)
        {

            // Only the plotter name of ps is used. Fresh settings on that plotter are built, so
            // ps's own media and type play no part.
            return GetPapersizes(ps.PlotConfigurationName, ref localPaperSizes);
        }


        /// <summary>
        /// Set PlotRoation 90 degrees nearest to the additional page layout manually specified by the user
        /// </summary>
        /// <param name="ps"></param>
        public static void SetAutoOrientation(PlotSettings ps)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            Extents2d Aera = ps.PlotWindowArea;
            // Compares whether the plot window is landscape (ties count as landscape) with whether
            // the paper is landscape. For example, a 400 x 200 window on 210 x 297 paper differ,
            // so the plot is rotated 90 degrees.
            bool viewOri=( (Aera.MaxPoint.X - Aera.MinPoint.X) >= (Aera.MaxPoint.Y - Aera.MinPoint.Y));
            bool papperOri = (ps.PlotPaperSize.X > ps.PlotPaperSize.Y);
            if (viewOri != papperOri)
            {
                psv.SetPlotRotation(ps, PlotRotation.Degrees090);
            }
            else
            {
                psv.SetPlotRotation(ps, PlotRotation.Degrees000);
            }

        }

        /// <summary>
        /// Return true if plotrotaion is OriPortrait
        /// </summary>
        /// <param name="PlotSettings"></param>
        /// <returns></returns>
        public static bool OriPortrait(PlotSettings PlotSettings)
        {
            // The paper shape is flipped by a quarter-turn rotation. For example, 297 x 210 paper
            // is landscape, but with Degrees090 it reports portrait.
            bool b_Orientation_Portrait = ((PlotSettings.PlotPaperSize.X < PlotSettings.PlotPaperSize.Y));
            if (PlotSettings.PlotRotation == PlotRotation.Degrees090 || PlotSettings.PlotRotation == PlotRotation.Degrees270)
            {
                b_Orientation_Portrait = !b_Orientation_Portrait;
            }
            return b_Orientation_Portrait;

        }

        /// <summary>
        /// Get a plot settings which matches sourcePs but have invalid audocad settings replace by starterPs
        /// </summary>
        /// <param name="sourcePs"></param>
        /// <param name="starterPs"></param>
        /// <param name="includePlotWhere"></param>
        /// <param name="includePlotScales"></param>
        public static Autodesk.AutoCAD.DatabaseServices.PlotSettings ClonePlotsetting(PlotSettings sourcePs, PlotSettings starterPs, bool includePlotWhere = false, bool includePlotScales = true)
        {
            using (Autodesk.AutoCAD.DatabaseServices.Transaction tr = Commons1.NewTrans())
            {




                // The result always takes the starter's model type.
                PlotSettings destPs = new PlotSettings(starterPs.ModelType);
                // When the types already match, a full copy of the source is returned and the
                // starter's values are not used.
                if (starterPs.ModelType == sourcePs.ModelType)
                {
                    destPs.CopyFrom(sourcePs);
                    return destPs;
                }




                PlotSettingsValidator psv = PlotSettingsValidator.Current;

                // Otherwise the starter supplies a valid base for the other type, and the source's
                // values are applied over it one by one through the validator.
                destPs.CopyFrom(starterPs);
                destPs.PlotSettingsName = sourcePs.PlotSettingsName;
                try
                {
                    // Device and media are applied first, and a failure here is rethrown naming
                    // both values.
                    psv.SetPlotConfigurationName(destPs, sourcePs.PlotConfigurationName, sourcePs.CanonicalMediaName);
                }
                catch (Exception)
                {
                    throw new Exception("Can't SetPlotConfigurationName and CanonicalMediaName: " + sourcePs.PlotConfigurationName + " | " + sourcePs.CanonicalMediaName);
                }

                // Style sheet failures are rethrown as well. All later steps up to the
                // transparency flag ignore their failures.
                destPs.PlotPlotStyles = sourcePs.PlotPlotStyles;
                try
                {
                    psv.SetCurrentStyleSheet(destPs, sourcePs.CurrentStyleSheet);
                }
                catch
                {
                    throw new Exception("Can't set CurrentStyleSheet: " + sourcePs.CurrentStyleSheet);
                }



                // The plot window and plot type are copied only on request, because window
                // coordinates from one space may not fit the other.
                if (includePlotWhere)
                {
                    psv.SetPlotWindowArea(destPs, sourcePs.PlotWindowArea);
                    try
                    {
                        psv.SetPlotType(destPs, sourcePs.PlotType);
                    }
                    catch
                    {
                    }
                }


                if (includePlotScales)
                {
                    // Update std scale
                    psv.SetUseStandardScale(destPs, sourcePs.UseStandardScale);
                    // A fixed standard scale is copied only when the scale type is not
                    // fit-to-paper. Otherwise a custom scale replaces it.
                    if (destPs.UseStandardScale == true)
                    {



                        psv.SetStdScaleType(destPs, sourcePs.StdScaleType);
                        if (sourcePs.StdScaleType != StdScaleType.StdScaleToFit)
                        {
                            try
                            {
                                psv.SetStdScale(destPs, sourcePs.StdScale);
                            }
                            catch
                            {
                            }

                        }



                    }
                    else
                    {
                        psv.SetCustomPrintScale(destPs, sourcePs.CustomPrintScale);
                    }
                }

                try
                {
                    psv.SetPlotCentered(destPs, sourcePs.PlotCentered);
                    psv.SetPlotOrigin(destPs, sourcePs.PlotOrigin);
                }
                catch
                {
                }
                try
                {
                    psv.SetPlotPaperUnits(destPs, sourcePs.PlotPaperUnits);
                    psv.SetPlotRotation(destPs, sourcePs.PlotRotation);
                    psv.SetPlotViewName(destPs, sourcePs.PlotViewName);
                }
                catch
                {
                }
                try
                {
                    destPs.DrawViewportsFirst = sourcePs.DrawViewportsFirst;
                    destPs.PlotViewportBorders = sourcePs.PlotViewportBorders;
                    destPs.PlotHidden = sourcePs.PlotHidden;

                }
                catch
                {
                }
                // This assignment is not inside a try block, so a failure here propagates to the
                // caller.
                destPs.PlotTransparency = sourcePs.PlotTransparency;

                try
                {
                    destPs.PrintLineweights = sourcePs.PrintLineweights;
                    destPs.ScaleLineweights = sourcePs.ScaleLineweights;


                }
                catch
                {
                }
                try
                {
                    destPs.ShadePlot = sourcePs.ShadePlot;
                    destPs.ShadePlotResLevel = sourcePs.ShadePlotResLevel;
                    destPs.ShadePlotCustomDpi = sourcePs.ShadePlotCustomDpi;

                }
                catch
                {
                }

                return destPs;
            }
        }

        
        /// <summary>
        /// Check if a PlotSettings is for PLtofile
        /// </summary>
        /// <param name="ps"></param>
        /// <returns></returns>

        public static bool IsPlotToFile(Autodesk.AutoCAD.DatabaseServices.PlotSettings ps)
        {
            try
            {
                // Remembers the current plot configuration so it can be restored after this query
                // switches to ps's device.
                string curr = PlotConfigManager.CurrentConfig.DeviceName;
                PlotConfigManager.SetCurrentConfig(ps.PlotConfigurationName);
                // A device that must plot to a file, or whose port name contains "PROMPT", counts
                // as plot-to-file.
                if (PlotConfigManager.CurrentConfig.PlotToFileCapability == PlotToFileCapability.MustPlotToFile)
                {
                    PlotConfigManager.SetCurrentConfig(curr);
                    return true;
                }
                if (PlotConfigManager.CurrentConfig.PortName.Contains("PROMPT"))
                {
                    PlotConfigManager.SetCurrentConfig(curr);
                    return true;
                }
                PlotConfigManager.SetCurrentConfig(curr);
                return false;
            }
            catch
            {
                // Any failure while switching or reading the configuration gives false.
                return false;
            }
        }
        /// <summary>
        /// Check a plot setting is Plot to file, validate invalid papper size etc
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="pi"></param>
        /// <param name="tran"></param>
        /// <param name="PlotResultsColl"></param>
        /// <returns></returns>
        public static bool IsPlotToFile(PlotSettings ps, out PlotInfo pi, Autodesk.AutoCAD.DatabaseServices.Transaction cTran = null, List<string> PlotResultsColl = null)
        {
            Transaction tran;
            // A transaction opened here is disposed on every return path below. A caller's
            // transaction is left open.
            if (cTran==null)
            {
                tran = Commons1.NewTrans();

            }
            else
            {
                tran = cTran;
            }
            


            // When ps's type differs from the current layout, it is replaced by a clone of the
            // matching type on the same plotter. The caller's object is not modified.
            bool modelIsCurrent= LayoutManager.Current.CurrentLayout == "Model";
            if (modelIsCurrent != ps.ModelType)
            {
                PlotSettings ps2 = NewPlotSettings(modelIsCurrent, null, ps.PlotConfigurationName);
                ps = ClonePlotsetting( ps,ps2, false, true);
            }
            // The plot information from _PlotConfig_And_PlotInfo is handed back through pi, and
            // its validated configuration is what gets tested.
            pi = _PlotConfig_And_PlotInfo(ps, tran, null, PlotResultsColl);
            PlotConfig config = pi.ValidatedConfig;

            

            //case 1: is PLOT to file
            if (config.PlotToFileCapability == PlotToFileCapability.MustPlotToFile)
            {
                if (cTran==null)
                    tran.Dispose();
                return true;
            }
            String devicename = "";
            string filename = "";

            //case 2: aka prompt filename: we only support them through PDF plotters
            try
            {
                // A missing port or device name leaves the empty default, so the tests below still
                // run.
                filename = config.PortName;
            } catch
            {
            }


            try
                {
                    devicename = config.DeviceName;
                }
                catch (Exception)
                {
                }

            // Output also counts as file output when the port name contains "PROMPT" or the device
            // name contains "PDF", ignoring case.
            if (filename!=null)
            if (filename.ToUpper().Contains("PROMPT")||devicename.ToUpper().Contains("PDF") )
            {
                    if (cTran == null)
                        tran.Dispose();

                    return true;
            }

            if (cTran==null)
                tran.Dispose();

            return false;
        }
        /// <summary>
        /// Watting until plotting process finish
        /// </summary>
        static bool WaitForPlotToFinish()
        {
            if (Autodesk.AutoCAD.PlottingServices.PlotFactory.ProcessPlotState != Autodesk.AutoCAD.PlottingServices.ProcessPlotState.NotPlotting)
            {
                Commons1.ThisEditor().WriteMessage("\nWaiting for plotter ...");
                // Each pass sleeps 100 ms, so the limit of 3000 passes allows about 300 seconds,
                // the 5 minutes reported by RunPlot.
                long t_out = 0;
                while (Autodesk.AutoCAD.PlottingServices.PlotFactory.ProcessPlotState != Autodesk.AutoCAD.PlottingServices.ProcessPlotState.NotPlotting)
                {
                    Thread.Sleep(100);
                    t_out += 1;
                    // Returns false on timeout. It returns true at once when no plot is running.
                    if (t_out > 3000)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Returns True if the given filepath can't be written
        /// </summary>
        /// <param name="filepath"></param>
        /// <returns></returns>
        public static bool FileIsNotForWrite(string filepath)
        {
           


                if (System.IO.File.Exists(filepath))
                {
                    try
                    {
                        // Opening an existing file for append and closing it at once tests write
                        // access without changing its contents.
                        FileStream fsFile = new FileStream(filepath, FileMode.Append, FileAccess.Write);
                        fsFile.Close();
                        fsFile.Dispose();
                        return false;
                    }
                    catch (System.Exception)
                    {
                        return true;
                    }
                }
                else
                {//thoi thu bang cich tao 1 file empty
                    try
                    {
                        // When the file does not exist, this test leaves an empty file at the
                        // path. RunPlot relies on that, since a zero-length file after plotting
                        // signals failed output.
                        FileStream fsFile = new FileStream(filepath, FileMode.Create);
                        fsFile.Close();
                        fsFile.Dispose();
                        return false;
                    }
                    catch (System.Exception)
                    {
                        return true;
                    }
                }
            

        }
        /// <summary>
        /// If the plotsetting point to a plotter, make a new page: its already checked and validated, use this funtion to run the plottig process
        /// File outout is auto-added with ps.PlotConfigurationName + " "+ psv.DriverName.Contains("xps else .pdf .dwf"
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="outputfilepath"></param>
        /// <param name="tran"></param>
        /// <param name="PlotResultsColl"></param>
        /// <param name="hidden"></param>
        /// <returns></returns>
        public static bool RunPlot(PlotSettings ps,ref string outputfilePath, Transaction tran, List<string> PlotResultsColl=null,bool hidden =false, int copies=1)
        {
            // The settings are brought to the current layout's type before anything else, as in
            // IsPlotToFile.
            bool modelIsCurrent = LayoutManager.Current.CurrentLayout == "Model";
            if (modelIsCurrent != ps.ModelType)
            {
                ps = ClonePlotsetting(  ps, NewPlotSettings(modelIsCurrent, null, ps.PlotConfigurationName));
            }

            // When not activated, nothing is logged and false is returned.
            if (!IsActivated)
            return false;
            
            if (PlotResultsColl == null)
                PlotResultsColl = new List<string>();

            bool plottofile;


            

            // May change ps's canonical media to the plotter's nearest size. The return value is
            // not checked, so when there is no near size the media is left as it is.
            PlotPaperSizeIsValid(ps);

            // Passes the caller's transaction through. pi is disposed on every later return path.
            plottofile = Plot.IsPlotToFile(ps, out PlotInfo pi, cTran: tran);

            PlotResultsColl.Add("Plotter:" + pi.ValidatedSettings.PlotConfigurationName);
            
            // The paper is reported by its locale name, looked up through the cache.
            PlotResultsColl.Add("Papper Size: "+GetPapersizeLocale( pi.ValidatedSettings.CanonicalMediaName,ps));
            PlotResultsColl.Add("Size: " + ps.PlotPaperSize);
            PlotResultsColl.Add("Style Sheet: " + pi.ValidatedSettings.CurrentStyleSheet);
            

            if (plottofile)
            {
                // File output is written once, whatever copy count was requested.
                copies = 1;
                //make sur path exists:
                string outputFolder = Path.GetDirectoryName(outputfilePath);
              
                // The target folder must already exist, because no folder is created here.
                if (!Directory.Exists(outputFolder))
                {
                    PlotResultsColl.Add("Folder doesn't exist: " + outputFolder);
                    pi.Dispose();
                    return false;

                }

                // The extension is appended to the given path, so callers pass a path without one.
                // For example, "C:\out\sheet1" on a PDF device becomes "C:\out\sheet1.pdf".
                PlotOutputFilePath(ps, ref outputfilePath, pi);
                PlotResultsColl.Add("Filename: " + outputfilePath);

                // The writability test runs after the extension is added, so it checks the final
                // file name.
                if (Plot.FileIsNotForWrite(outputfilePath))
                {
                    PlotResultsColl.Add("Output file is not accessible.");
                    pi.Dispose();
                    return false;
                }
            }
            else
            {
                // For device output, the caller's path is cleared to null.
                outputfilePath = null;
            }

            // Waits for another plot in progress, up to the timeout, before starting this one.
            if (!WaitForPlotToFinish())
            {
                PlotResultsColl.Add("Failed");
                PlotResultsColl.Add("Waiting exceeds 5 mins.");
                pi.Dispose();
                return false;
            }

            // Rechecks the state, so a plot that started after the wait falls through to the
            // "Failed." result.
            if (Autodesk.AutoCAD.PlottingServices.PlotFactory.ProcessPlotState == Autodesk.AutoCAD.PlottingServices.ProcessPlotState.NotPlotting)
            {
                // One page in one document is sent through a publish engine. Each Begin call is
                // matched by its End call.
                using (PlotEngine pe = PlotFactory.CreatePublishEngine())
                {
                    if (hidden)
                    {
                        // The hidden path runs the same page sequence without a progress dialog.
                        // A failure while generating is recorded as on the other path, and the
                        // page and document are still closed.
                        pe.BeginPlot(null, null);
                        // The working database's file name labels the document, and plottofile and
                        // the output path decide where the output goes.
                        pe.BeginDocument(pi, HostApplicationServices.WorkingDatabase.Filename, null, copies, plottofile, outputfilePath);
                        PlotPageInfo ppi = new PlotPageInfo();
                        pe.BeginPage(ppi, pi, true, null);
                        try
                        {
                            pe.BeginGenerateGraphics(null);
                            pe.EndGenerateGraphics(null);
                            pe.EndPage(null);
                            pe.EndDocument(null);
                        }
                        catch (Exception ex)
                        {
                            PlotResultsColl.Add("Plot failed: " + ex.Message + ". If plot to file, please check the file path.");
                            try { pe.EndPage(null); } catch (Exception) { }
                            try { pe.EndDocument(null); } catch (Exception) { }
                            pe.EndPlot(null);
                            pi.Dispose();
                            return false;
                        }
                        

                        pe.EndPlot(null);
                    }
                    else
                    {
                        // Arguments: not a preview, one sheet, and a cancel-sheet button shown.
                        using (PlotProgressDialog pd = new PlotProgressDialog(false, 1, true))
                        {
                            #region ModelName
                            pd.set_PlotMsgString(PlotMessageIndex.DialogTitle, "Plot Progress");
                            pd.set_PlotMsgString(PlotMessageIndex.CancelJobButtonMessage, "Cancel Job");
                            pd.set_PlotMsgString(PlotMessageIndex.CancelSheetButtonMessage, "Cancel Sheet");
                            pd.set_PlotMsgString(PlotMessageIndex.SheetSetProgressCaption, "Sheet Set Progress");
                            pd.set_PlotMsgString(PlotMessageIndex.SheetProgressCaption, "Sheet Progress");

                            
                            pd.LowerPlotProgressRange = 0;
                            pd.UpperPlotProgressRange = 100;
                            pd.PlotProgressPos = 0;

                            pd.OnBeginPlot();
                            pd.IsVisible = true;

                            // The dialog is handed to the engine, so it is begun before the plot
                            // and ended in the finally block below.
                            pe.BeginPlot(pd, null);
                            pe.BeginDocument(pi, HostApplicationServices.WorkingDatabase.Filename, null, copies, plottofile, outputfilePath);


                            pd.OnBeginSheet();

                            pd.LowerSheetProgressRange = 0;
                            pd.UpperSheetProgressRange = 100;
                            pd.SheetProgressPos = 0;
                            #endregion

                            PlotPageInfo ppi = new PlotPageInfo();
                            // The same plot info used to validate the settings describes the
                            // single page.
                            pe.BeginPage(ppi, pi, true, null);

                            // Records a graphics failure so the engine and dialog can still be
                            // ended before the method returns false.
                            bool hasFailure = false;

                            try
                            {
                                pe.BeginGenerateGraphics(null);
                                pe.EndGenerateGraphics(null);
                            }
                            catch (Exception ex)
                            {

                                PlotResultsColl.Add("Plot failed: " + ex.Message + ". If plot to file, please check the file path.");
                                hasFailure = true;
                            }
                            finally
                            {
                                // Each End call has its own guard, so one failing call does not
                                // skip the others or the dialog's end calls.
                                try
                                {
                                    pe.EndPage(null);
                                }
                                catch (Exception)
                                {

                                }
                                try
                                {
                                    pe.EndDocument(null);
                                }
                                catch (Exception)
                                {

                                }
                                try
                                {
                                    pe.EndPlot(null);
                                }
                                catch (Exception)
                                {

                                }

                                // The progress bars are set to full and the dialog's sheet and
                                // plot are ended, whether or not generation failed.
                                pd.SheetProgressPos = 100;
                                pd.OnEndSheet();
                                pd.PlotProgressPos = 100;
                                pd.OnEndPlot();
                            }
                            if (hasFailure)
                            {
                                pi.Dispose();
                                return false;
                            }

                        }
                    }
                }

                // For file output, a zero-length file means nothing was written, since the file
                // was created empty by the writability check.
                if (plottofile)
                if (new System.IO.FileInfo(outputfilePath).Length == 0)
                    {
                        PlotResultsColl.Add("Failed plotting to file: 0 KB.");
                        pi.Dispose();
                        return false;
                    }

                // Success is reported only after the engine finished and, for file output, the
                // file has content.
                PlotResultsColl.Add("Success.");
                pi.Dispose();
                return true;
            }

            // Reached only when a plot was already running at the recheck.
            PlotResultsColl.Add("Failed.");
            pi.Dispose();
            return false;

        }

        /// <summary>
        /// Find a similar medianame to approximate the orginal dimension as much as possible, this action is required since a new page setting can't tolean but -0.2mà
        /// </summary>
        /// <param name="ps"></param>
        /// <returns></returns>
        static bool PlotPaperSizeIsValid(PlotSettings ps)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;
            string s;
            // Looks up the plotter's nearest canonical paper for ps's current size.
            s = FindSimilarPapersizes(ps, ps.PlotConfigurationName, true);
                
            // No candidate within tolerance returns false and leaves ps unchanged.
            if (string.IsNullOrEmpty(s)) return false;

            // The media is set only when the match is a different name.
            if (s != ps.CanonicalMediaName)
                psv.SetCanonicalMediaName(ps, s);

            return true;
        }
        /// <summary>
        /// Update outputfile path to suit the PDF/XPS setting
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="outputfilePath"></param>
        /// <param name="pi"></param>
        static void PlotOutputFilePath(PlotSettings ps, ref string outputfilePath, PlotInfo pi = null)
        {
            // Both the plotter name and the current configuration's driver name are searched,
            // ignoring case.
            string p = ps.PlotConfigurationName+" "+PlotConfigManager.CurrentConfig.DriverName;
            p = p.ToUpper();
            // XPS is tested before PDF and DWF, and the first match decides the extension. With no
            // match the path is left without an extension.
            if (p.Contains("XPS"))
            {
                outputfilePath += ".xps";
                return;
            }

            if (p.Contains("PDF"))
            {
                outputfilePath += ".pdf";
                return;
            }

            if (p.Contains("DWF"))
            {
                outputfilePath += ".dwf";
                return;
            }
        }
        /// <summary>
        /// Call this fuction to set merge files into a PDF
        /// </summary>
        /// <param name="files"></param>
        /// <param name="outputfile"></param>
        static void PlotPdfMergeFiles(string[] files, string outputfile)
        {
            // Pages from every input file are added, in the order given, to one new document that
            // is saved at the end.
            PdfSharp.Pdf.PdfDocument outputDocument = new PdfSharp.Pdf.PdfDocument();
            using (outputDocument)
            {
                foreach (string file in files)
                {
                    try
                    {
                        // Import mode is opened because PdfSharp only lets pages from such
                        // documents be added to another document.
                        PdfSharp.Pdf.PdfDocument inputDocument = PdfSharp.Pdf.IO.PdfReader.Open(file, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import);
                        using (inputDocument)
                        {
                            // Iterate pages
                            int count = inputDocument.PageCount;
                            for (int idx = 0; idx < count; idx++)
                            {
                                PdfSharp.Pdf.PdfPage page = inputDocument.Pages[idx];
                                // A file that cannot be opened or read is skipped without any
                                // message, and its pages are left out.
                                outputDocument.AddPage(page);
                            }
                        }
                    }
                    catch
                    {

                    }
                  
                }

                // The merged document is written to outputfile.
                outputDocument.Save(outputfile);
            }
        }

        /// <summary>
        /// Apply the alternative plotting settings
        /// any input "" will be ignore 
        /// </summary>
        /// <param name="ps">thrown in exception if invalid settings</param>
        /// <param name="AltPlotterName"></param>
        /// <param name="AltPapersize"></param>
        /// <param name="AltCtb"></param>
        public static void ApplyAlts(PlotSettings ps,string AltPlotterName = null, string AltPapersize = null, string AltCtb=null)
        {
            PlotSettingsValidator psv = PlotSettingsValidator.Current;


            // The original device, paper, units and size are recorded so that units and
            // orientation can be restored after the changes.
            string PlotterName = ps.PlotConfigurationName;
            string PaperName = ps.CanonicalMediaName;
            PlotPaperUnit PlotPaperUnits = ps.PlotPaperUnits;
            var PaperSize = ps.PlotPaperSize;

            try
            {
                // Tries to open ps for writing when it is database-resident and read-only. A
                // failure here is ignored.
                if (!ps.IsWriteEnabled) { ps.UpgradeOpen(); };
            }
            catch (Exception)
            {
            }
            try
            {
                    

                if (!string.IsNullOrEmpty(AltPlotterName))
                {

                    PlotterName = AltPlotterName;

                    // With a new plotter but no new paper, the paper closest in size to the old
                    // one is chosen. If none is near, null media lets the validator pick.
                    if (string.IsNullOrEmpty(AltPapersize))
                    {
                        PaperName = FindSimilarPapersizes(ps, PlotterName,true);
                        psv.SetPlotConfigurationName(ps, PlotterName, PaperName);
                    }
                    else
                    {
                        //priority to new plotter (not an earlier paper size)
                        psv.SetPlotConfigurationName(ps, PlotterName, null);
                        // When a new paper is also given, the plotter's default media is taken
                        // here and replaced by the new paper below.
                        PaperName = ps.CanonicalMediaName;
                    }

                }

                if (!string.IsNullOrEmpty(AltCtb))
                {
                    try
                    {
                        // A rejected style sheet ends the method through the outer handler.
                        psv.SetCurrentStyleSheet(ps, AltCtb);

                    }
                    catch (Exception)
                    {
                        throw;
                    }
                }

                if (!string.IsNullOrEmpty(AltPapersize))
                {
                    PaperName = AltPapersize;
                    // AltPapersize is a locale name and is turned into a canonical name for the
                    // current plotter. An unknown name gives "", which the validator is then asked
                    // to set.
                    PaperName = GetPapersizeMediaName(PaperName, ps);
                    psv.SetCanonicalMediaName(ps, PaperName);
                }
                try
                {
                    // The original paper units are restored, because changing device or media can
                    // change them.
                    psv.SetPlotPaperUnits(ps, PlotPaperUnits);

                }
                catch
                {
                }
                //auto orientation again:
                if ((ps.PlotPaperSize.X > ps.PlotPaperSize.Y) != (PaperSize.X > PaperSize.Y))
                {
                    // When the paper's landscape state changed, the rotation moves one enum step:
                    // 0 becomes 90 and 180 becomes 270, while 90 becomes 0 and 270 becomes 180.
                    if ((ps.PlotRotation == PlotRotation.Degrees000) | (ps.PlotRotation == PlotRotation.Degrees180))
                    {
                        psv.SetPlotRotation(ps, ps.PlotRotation + 1);
                    }
                    else
                    {
                        psv.SetPlotRotation(ps, ps.PlotRotation - 1);
                    }
                }








            }
            catch (Exception ex)
            {
                // Every failure in the block, including the style sheet rethrow, is reported as
                // one exception carrying the inner message.
                throw new Exception("Apply Alts fails: " + ex.Message);
            }
        }
    }
        
    }
