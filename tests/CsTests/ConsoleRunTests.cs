/*
 * Exercises the console-side job: a clsRun2Core and its sheets are either saved to a job file and
 * run through md_Commands.PublishDST, or run directly with Run, in a drawing opened in the
 * document manager. Each sheet's result string and the page size of the PDF it produced are then
 * checked. Further tests cover the JSON round trip of jobs and sheets and the shared library
 * resolver. The constructor opens the plot activation gate and captures the static job file
 * setting; Dispose closes all documents, shuts the gate, restores that setting so later tests see
 * it unchanged, and deletes the temporary folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NorsaFen;
using Xunit;
using CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace CsTests
{
    /// <summary>The console job (accoreJTBBATCHPUBLISH): clsRun2Core read from its file, run in the open drawing, written back.</summary>
    public class ConsoleRunTests : IDisposable
    {
        readonly string dir = Path.Combine(Path.GetTempPath(), "ConsoleRunTests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured at construction because a test overwrites this static value.
        /// </summary>
        readonly string savedJobSetting = clsRun2Core.inputjsonfilepath;

        public ConsoleRunTests()
        {
            Directory.CreateDirectory(dir);
            BrimeBex.Plot.IsActivated = true;   // the activation gate stays closed for the add-in's own key
        }

        public void Dispose()
        {
            CoreApp.DocumentManager.CloseAll();
            BrimeBex.Plot.IsActivated = false;
            clsRun2Core.inputjsonfilepath = savedJobSetting;
            Directory.Delete(dir, true);
        }

        static string Data(string relative)
        {
            for (var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); d != null; d = d.Parent)
                if (File.Exists(Path.Combine(d.FullName, "tests", "data", relative))) return Path.Combine(d.FullName, "tests", "data", relative);
            throw new FileNotFoundException(relative);
        }

        /// <summary>
        /// Returns the opened document's Name, which the first test uses as the job's drawingpath.
        /// </summary>
        static string Open(string relative) => CoreApp.DocumentManager.Open(Data(relative), false).Name;

        /// <summary>
        /// With the default empty subfolders, the PDF goes directly into the "out" folder.
        /// </summary>
        plotSheet Sheet(string layout, string file, string subfolders = "") =>
            new plotSheet { layoutname = layout, outputfilename = file, outputfolder = Path.Combine(dir, "out"), subfolders = subfolders };

        /// <summary>
        /// Reads only the first page and rounds its width and height to whole millimetres, so exact
        /// comparisons tolerate fractional sizes; the result is {width, height}.
        /// </summary>
        static double[] PageSize(string pdf)
        {
            using (var doc = PdfSharp.Pdf.IO.PdfReader.Open(pdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import))
                return new[] { Math.Round(doc.Pages[0].Width.Millimeter), Math.Round(doc.Pages[0].Height.Millimeter) };
        }

        [Fact]
        public void ConsoleCommandPlotsBothLayoutsAndWritesResultsIntoTheJobFile()
        {
            string dwg = Open("console/Two.dwg");
            string jobFile = Path.Combine(dir, "job.json");
            var job = new clsRun2Core { drawingpath = dwg };
            // Sheet2's subfolders value "Sub\Dir" places its PDF under out/Sub/Dir; Sheet9 is not
            // a layout of Two.dwg.
            job.sheets.AddRange(new[] { Sheet("Sheet1", "A-101"), Sheet("Sheet2", "A-102", @"Sub\Dir"), Sheet("Sheet9", "A-109") });
            job.Save2File(jobFile);
            clsRun2Core.inputjsonfilepath = jobFile;   // rooted: PublishDST uses it as it is

            md_Commands.PublishDST();

            // The results are read back from the file, which proves PublishDST wrote them into the
            // job file.
            List<plotSheet> results = clsRun2Core.FromFile(jobFile).sheets;
            string pdf1 = Path.Combine(dir, "out", "A-101.pdf"), pdf2 = Path.Combine(dir, "out", "Sub", "Dir", "A-102.pdf");
            Assert.Equal("Success: " + pdf1, results[0].result);
            Assert.Equal("Success: " + pdf2, results[1].result);
            Assert.Equal("Error: layout not found: Sheet9", results[2].result);
            // The two pages differ in size, so each layout is plotted on its own paper rather than
            // on one shared setup.
            Assert.Equal(new double[] { 297, 210 }, PageSize(pdf1));
            Assert.Equal(new double[] { 841, 594 }, PageSize(pdf2));
            // A sheet whose layout is missing produces no file at all.
            Assert.False(File.Exists(Path.Combine(dir, "out", "A-109.pdf")));
        }

        [Fact]
        public void PageSetupFromOtherDrawingLayoutByHandleAndTitleBlockWindow()
        {
            Open("console/Two.dwg");
            // No drawingpath is set, so the job relies on the drawing opened above; the named page
            // setup is taken from A.dwg and applied to every sheet.
            var job = new clsRun2Core { PageSetupDrawing = Data("drawings/A.dwg"), PageSetup = "PDF A3" };
            job.sheets.AddRange(new[] { Sheet("Sheet1", "s1"), Sheet("Renamed", "s2"), Sheet("Sheet2", "tb") });
            // No layout carries the name "Renamed", yet this sheet must succeed, so the layout has
            // to be found through layoutnamehandle.
            job.sheets[1].layoutnamehandle = "31";
            // As the test name says, the plot window comes from this title block; its portrait
            // shape is why tb.pdf is expected upright.
            job.sheets[2].titleblockhandle = "40";

            job.Run();

            Assert.All(job.sheets, s => Assert.StartsWith("Success: ", s.result));
            // 420 × 297 is landscape A3, matching the "PDF A3" setup used for every sheet.
            Assert.Equal(new double[] { 420, 297 }, PageSize(Path.Combine(dir, "out", "s1.pdf")));
            Assert.Equal(new double[] { 420, 297 }, PageSize(Path.Combine(dir, "out", "s2.pdf")));
            Assert.Equal(new double[] { 297, 420 }, PageSize(Path.Combine(dir, "out", "tb.pdf")));   // portrait block: turned
        }

        [Fact]
        public void MissingLayoutAndClosedActivationGateAreReported()
        {
            Open("console/Two.dwg");
            // The gate is shut only after the drawing is open, so opening is not affected.
            BrimeBex.Plot.IsActivated = false;
            var job = new clsRun2Core();
            job.sheets.AddRange(new[] { Sheet("Nope", "x"), Sheet("Sheet1", "y") });

            job.Run();

            // Both sheets get their own result: the missing layout is reported as not found, and
            // the next sheet is still attempted and refused at the gate.
            Assert.Equal("Error: layout not found: Nope", job.sheets[0].result);
            Assert.Equal("Error: plot refused (plotting library not activated)", job.sheets[1].result);
        }

        [Fact]
        public void JobFilesRoundTrip()
        {
            // PlotStamp is left at its default and expected false after the round trip.
            var job = new clsRun2Core { drawingpath = @"C:\P\A.dwg", PageSetup = "PDF A3", AltPlotter = "DWG To PDF.pc3", PDFSHX = true, accoreconsole = "console.exe" };
            job.sheets.Add(new plotSheet { ID = 3, layoutname = "L1", titleblockhandle = "40", outputfilename = "A-101", subfolders = "S", pdfDestination = "A.pdf" });
            string all = Path.Combine(dir, "all.json"), one = Path.Combine(dir, "one.json");

            // The list also holds a default job, so the count check shows an empty job survives
            // serialization too.
            clsRun2Core.JasonSerialize_ToFile(new List<clsRun2Core> { job, new clsRun2Core() }, typeof(List<clsRun2Core>), all, Newtonsoft.Json.Formatting.Indented);
            var list = Newtonsoft.Json.JsonConvert.DeserializeObject<List<clsRun2Core>>(File.ReadAllText(all));
            // The single-job Save2File and FromFile pair is checked on the first entry, after the
            // list format.
            list[0].Save2File(one);
            clsRun2Core back = clsRun2Core.FromFile(one);

            Assert.Equal(2, list.Count);
            Assert.Equal(new object[] { @"C:\P\A.dwg", "PDF A3", "DWG To PDF.pc3", true, false, "console.exe" },
                new object[] { back.drawingpath, back.PageSetup, back.AltPlotter, back.PDFSHX, back.PlotStamp, back.accoreconsole });
            plotSheet s = back.sheets.Single();
            Assert.Equal(new object[] { 3, "L1", "40", "A-101", "S", "A.pdf" },
                new object[] { s.ID, s.layoutname, s.titleblockhandle, s.outputfilename, s.subfolders, s.pdfDestination });
            // GetAppFolderPath is expected to leave the folder existing.
            Assert.True(Directory.Exists(clsRun2Core.GetAppFolderPath()));
        }

        [Fact]
        public void SharedLibraryResolverLetsAShortNameThatIsFoundNowhereFailAsNotFound()
        {
            // Patch installs the resolver for the shared libraries on the current domain.
            LoadSharedDlls.Patch(AppDomain.CurrentDomain, typeof(clsRun2Core).Assembly);
            // A name found in no folder must end as the usual FileNotFoundException.
            Assert.Throws<FileNotFoundException>(() => System.Reflection.Assembly.Load("NoSuchSharedLibrary"));
        }
    }
}
