using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using BrimeBex;
using Newtonsoft.Json;

namespace NorsaFen
{
    /// <summary>
    /// A publish job for one drawing, as the background publish writes it to a JSON file and the
    /// console command (accoreJTBBATCHPUBLISH) reads, runs and writes back with the results.
    /// </summary>
    public class clsRun2Core
    {
        // Settings shared by the add-in and the console command. File names are relative to
        // GetAppFolderPath() (a rooted path is used as it is).
        /// <summary>Job file of the drawing the console runs.</summary>
        public static string inputjsonfilepath = "BatchPublishJob.json";
        /// <summary>Job file of all drawings of a background publish; its presence means a job is pending.</summary>
        public static string inputjson_all_filepath = "BatchPublishAllJobs.json";
        /// <summary>Background program, in the add-in's folder, that runs the console per drawing.</summary>
        public static string externalappname = "BatchPublishRunner.exe";
        /// <summary>Console program used when none is found in the host's folder.</summary>
        public static string accoreconsoleFilePath = @"C:\Program Files\Autodesk\AutoCAD 2024\accoreconsole.exe";

        public string drawingpath = "";
        public List<plotSheet> sheets = new List<plotSheet>();
        /// <summary>Drawing that holds the named page setup; empty means the open drawing.</summary>
        public string PageSetupDrawing = "";
        /// <summary>Named page setup for every sheet; empty keeps each layout's own.</summary>
        public string PageSetup = "";
        public string AltPlotter = "";
        /// <summary>Paper by its locale name on the plotter.</summary>
        public string AltPaperSize = "";
        public string AltPlotStyle = "";
        public bool PDFSHX;
        public bool PlotStamp;
        /// <summary>Console program the background program starts for this drawing.</summary>
        public string accoreconsole = "";

        /// <summary>The add-in's folder in the user's application data, created when missing.</summary>
        public static string GetAppFolderPath()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FENROTOR", "BatchPublish");
            Directory.CreateDirectory(path);
            return path;
        }

        public static void JasonSerialize_ToFile(object obj, Type type, string path, Formatting formatting)
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(path));
            Directory.CreateDirectory(dir);
            File.WriteAllText(path, JsonConvert.SerializeObject(obj, type, formatting, new JsonSerializerSettings()));
        }

        public static clsRun2Core FromFile(string path) =>
            JsonConvert.DeserializeObject<clsRun2Core>(File.ReadAllText(path), new JsonSerializerSettings { ObjectCreationHandling = ObjectCreationHandling.Replace });

        public void Save2File(string path) => JasonSerialize_ToFile(this, typeof(clsRun2Core), path, Formatting.Indented);

        /// <summary>
        /// Plots every sheet in the open drawing (the job's drawing is opened when none is) and writes
        /// each sheet's result. A failing sheet does not stop the others.
        /// </summary>
        public void Run()
        {
            if (sheets == null) sheets = new List<plotSheet>();
            Document doc = Commons1.ThisDocument();
            try
            {
                if (doc == null) doc = Commons1.OpenDrawing(drawingpath, false);
            }
            catch (Exception ex)
            {
                SetAll("Error: drawing not opened: " + ex.Message);
                return;
            }
            try { Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PDFSHX", (short)(PDFSHX ? 1 : 0)); } catch (Exception) { }

            PlotSettings setup = null;
            if (!string.IsNullOrEmpty(PageSetup))
            {
                try { setup = LoadPageSetup(); }
                catch (Exception ex) { SetAll("Error: " + ex.Message); return; }
            }
            using (doc.LockDocument())
            using (Transaction tr = Commons1.NewTrans(doc.Database))
            {
                var dwg = new AcadDrawing(doc.Database, tr);
                foreach (plotSheet sheet in sheets)
                {
                    try { sheet.result = PlotSheet(sheet, dwg, setup); }
                    catch (Exception ex) { sheet.result = "Error: " + ex.Message; }
                    Commons1.ThisEditor()?.WriteMessage("\n" + sheet.layoutname + ": " + sheet.result);
                }
                tr.Commit();
            }
        }

        void SetAll(string result)
        {
            foreach (plotSheet sheet in sheets) sheet.result = result;
        }

        /// <summary>A detached copy of the named page setup of PageSetupDrawing (the open drawing when empty).</summary>
        PlotSettings LoadPageSetup()
        {
            string path = string.IsNullOrEmpty(PageSetupDrawing) ? Commons1.ThisFileName() : PageSetupDrawing;
            Document owner = null;
            Database db = Commons1.OpenDwgAsHiddenDatabase(path, ref owner);
            try
            {
                return Plot.GetPlotSettings(db, true, false).FirstOrDefault(p => p.PlotSettingsName == PageSetup)
                    ?? throw new Exception("page setup '" + PageSetup + "' not found in " + path);
            }
            finally
            {
                if (owner == null) db.Dispose();
            }
        }

        string PlotSheet(plotSheet sheet, AcadDrawing dwg, PlotSettings setup)
        {
            DBDictionary layouts = dwg.Layouts(OpenMode.ForRead);
            string name = sheet.layoutname ?? "";
            if (!layouts.Contains(name) && !string.IsNullOrEmpty(sheet.layoutnamehandle)
                && Commons1.Handent(sheet.layoutnamehandle, dwg) is ObjectId lid && !lid.IsNull
                && dwg.Transaction.GetObject(lid, OpenMode.ForRead) is Layout byHandle)
                name = byHandle.LayoutName;
            if (!layouts.Contains(name)) return "Error: layout not found: " + sheet.layoutname;
            LayoutManager.Current.CurrentLayout = name;
            var layout = (Layout)dwg.Transaction.GetObject(layouts.GetAt(name), OpenMode.ForRead);

            // Own copy per sheet: the window plot below changes it.
            PlotSettings ps;
            if (setup != null) ps = Plot.ClonePlotsetting(setup, layout, false, true);
            else
            {
                ps = new PlotSettings(layout.ModelType);
                PlotSettings named = layout.PlotSettingsName == "" ? null
                    : Plot.GetPlotSettings(dwg.Database, true, true, dwg.Transaction).FirstOrDefault(p => p.PlotSettingsName == layout.PlotSettingsName);
                ps.CopyFrom(named ?? layout);
            }
            Plot.ApplyAlts(ps, AltPlotter, AltPaperSize, AltPlotStyle);

            if (!string.IsNullOrEmpty(sheet.titleblockhandle))
            {
                ObjectId id = Commons1.Handent(sheet.titleblockhandle, dwg);
                if (id.IsNull || !(dwg.Transaction.GetObject(id, OpenMode.ForRead) is BlockReference br))
                    return "Error: title block not found: " + sheet.titleblockhandle;
                Extents3d ext = br.GeometricExtents;
                if (ext.MaxPoint.X - ext.MinPoint.X < 0.01 || ext.MaxPoint.Y - ext.MinPoint.Y < 0.01)
                    return "Error: title block has no extents: " + sheet.titleblockhandle;
                PlotSettingsValidator psv = PlotSettingsValidator.Current;
                psv.SetPlotWindowArea(ps, new Extents2d(ext.MinPoint.X, ext.MinPoint.Y, ext.MaxPoint.X, ext.MaxPoint.Y));
                psv.SetPlotType(ps, PlotType.Window);
                psv.SetStdScaleType(ps, StdScaleType.ScaleToFit);
                Plot.SetAutoOrientation(ps);
            }

            string file = null;
            if (Plot.IsPlotToFile(ps))
            {
                string fileName = string.IsNullOrEmpty(sheet.outputfilename) ? name : sheet.outputfilename;
                if (!md_Commands.CheckValidFileName(fileName) || fileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                    return "Error: invalid file name: " + fileName;
                string folder = string.IsNullOrEmpty(sheet.outputfolder) ? Path.GetDirectoryName(dwg.Database.Filename) : sheet.outputfolder;
                if (!string.IsNullOrEmpty(sheet.subfolders))
                    folder = Path.Combine(folder, sheet.subfolders.Replace('\\', Path.DirectorySeparatorChar).Replace('/', Path.DirectorySeparatorChar));
                Directory.CreateDirectory(folder);
                // No extension: RunPlot adds the plotter's.
                file = Path.Combine(folder, fileName);
            }
            var log = new List<string>();
            if (Plot.RunPlot(ps, ref file, dwg.Transaction, log, true, 1))
                return "Success: " + (file ?? ps.PlotConfigurationName);
            // RunPlot refuses without a word while the plotting library is not activated.
            return "Error: " + (log.Count == 0 ? "plot refused (plotting library not activated)" : string.Join("; ", log));
        }
    }
}
