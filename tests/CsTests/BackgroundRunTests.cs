/*
 * Runs the background program as a real child process over a job file that lists two drawings,
 * then checks the log it leaves and that it deleted the job file. Each test instance owns a
 * temporary folder, created in the constructor and removed recursively in Dispose. The runner's
 * application data folder is pointed into that folder through an environment variable, so the job
 * file and the log are written and read there. Job builds one clsRun2Core per drawing, with every
 * sheet written to the folder's "out" subfolder.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using NorsaFen;
using Xunit;

namespace CsTests
{
    /// <summary>The background program (clsRun2Core.externalappname) over two drawings with the stand-in console, as real processes.</summary>
    public class BackgroundRunTests : IDisposable
    {
        /// <summary>
        /// The GUID suffix gives every test instance a folder of its own.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "BackgroundRunTests-" + Guid.NewGuid().ToString("N"));

        public BackgroundRunTests() => Directory.CreateDirectory(dir);

        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>
        /// Walks up from the test binary folder until some ancestor holds
        /// tests/data/&lt;relative&gt;, so the lookup works however deep the build output sits;
        /// throws FileNotFoundException when no ancestor has the file.
        /// </summary>
        static string Data(string relative)
        {
            for (var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); d != null; d = d.Parent)
                if (File.Exists(Path.Combine(d.FullName, "tests", "data", relative))) return Path.Combine(d.FullName, "tests", "data", relative);
            throw new FileNotFoundException(relative);
        }

        /// <summary>
        /// Each layout name becomes one sheet whose output file name is the layout name itself.
        /// </summary>
        clsRun2Core Job(string drawing, params string[] layouts)
        {
            // accoreconsole is the CadHost.exe beside the test binaries, which the runner starts
            // for each drawing.
            var job = new clsRun2Core { drawingpath = Data(drawing), accoreconsole = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CadHost.exe") };
            foreach (string layout in layouts)
                job.sheets.Add(new plotSheet { layoutname = layout, outputfilename = layout, outputfolder = Path.Combine(dir, "out") });
            return job;
        }

        [Fact]
        public void RunsTheConsolePerDrawingRecordsTheResultsAndRemovesTheJobFile()
        {
            // The application data folder of the runner and of the consoles it starts (Mono reads XDG_CONFIG_HOME).
            string allJobs = Path.Combine(dir, "FENROTOR", "BatchPublish", clsRun2Core.inputjson_all_filepath);
            // Sheet9 does not exist in Two.dwg, so the log must show a lookup error for it next to
            // the refused plots.
            var jobs = new List<clsRun2Core> { Job("console/Two.dwg", "Sheet1", "Sheet9"), Job("drawings/A.dwg", "L1") };
            clsRun2Core.JasonSerialize_ToFile(jobs, typeof(List<clsRun2Core>), allJobs, Newtonsoft.Json.Formatting.Indented);
            var start = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, clsRun2Core.externalappname))
                { UseShellExecute = false, RedirectStandardOutput = true };
            start.EnvironmentVariables["XDG_CONFIG_HOME"] = dir;

            using (Process runner = Process.Start(start))
            {
                // Draining standard output before waiting keeps the child from blocking on a full
                // pipe.
                runner.StandardOutput.ReadToEnd();
                // Fails the test if the runner takes longer than 60 seconds.
                Assert.True(runner.WaitForExit(60000));
            }

            // The runner deletes the job file once all jobs are processed.
            Assert.False(File.Exists(allJobs));
            // Plot's gate is closed in the consoles' own processes: each plot is refused and recorded.
            const string refused = "Error: plot refused (plotting library not activated)";
            // The log sits beside the job file with a .log extension: for each drawing, its full
            // path, then one indented "layout: result" line per sheet in job order.
            Assert.Equal(new[] { Data("console/Two.dwg"), "  Sheet1: " + refused, "  Sheet9: Error: layout not found: Sheet9", Data("drawings/A.dwg"), "  L1: " + refused },
                File.ReadAllLines(Path.ChangeExtension(allJobs, ".log")));
        }
    }
}
