using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

namespace NorsaFen
{
    /// <summary>
    /// The background program the publish window starts (clsRun2Core.externalappname, in the add-in's
    /// folder). It reads the job file of all drawings (inputjson_all_filepath), runs the console once per
    /// drawing with that drawing's job as the console's input file (inputjsonfilepath) and a script that
    /// loads the console command and runs accoreJTBBATCHPUBLISH, records each drawing's results in a log
    /// beside the job file, merges the PDFs that share a pdfDestination and removes the job file, which
    /// ends the window's pending-job refusal.
    /// </summary>
    internal static class BatchPublishRunner
    {
        const string Success = "Success: ";

        static int Main()
        {
            string appFolder = clsRun2Core.GetAppFolderPath();
            string allJobsFile = Path.Combine(appFolder, clsRun2Core.inputjson_all_filepath);
            if (!File.Exists(allJobsFile))
            {
                Console.Error.WriteLine("No background publish job: " + allJobsFile);
                return 1;
            }
            List<clsRun2Core> jobs = JsonConvert.DeserializeObject<List<clsRun2Core>>(File.ReadAllText(allJobsFile),
                new JsonSerializerSettings { ObjectCreationHandling = ObjectCreationHandling.Replace }) ?? new List<clsRun2Core>();
            string jobFile = Path.Combine(appFolder, clsRun2Core.inputjsonfilepath);
            string script = Path.Combine(appFolder, Path.ChangeExtension(clsRun2Core.externalappname, ".scr"));
            File.WriteAllLines(script, new[]
            {
                "NETLOAD \"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NorsaFen.dll") + "\"",
                "accoreJTBBATCHPUBLISH",
            });

            var log = new List<string>();
            foreach (clsRun2Core job in jobs)
            {
                if (job.sheets == null) job.sheets = new List<plotSheet>();
                Log(log, job.drawingpath);
                try
                {
                    job.Save2File(jobFile);
                    string console = string.IsNullOrEmpty(job.accoreconsole) ? clsRun2Core.accoreconsoleFilePath : job.accoreconsole;
                    int exitCode = RunConsole(console, job.drawingpath, script);
                    List<plotSheet> done = clsRun2Core.FromFile(jobFile).sheets ?? new List<plotSheet>();
                    for (int i = 0; i < job.sheets.Count; i++)
                    {
                        string result = i < done.Count ? done[i].result : "";
                        job.sheets[i].result = string.IsNullOrEmpty(result) ? "Error: no result from the console (exit code " + exitCode + ")" : result;
                    }
                }
                catch (Exception ex)
                {
                    foreach (plotSheet sheet in job.sheets) sheet.result = "Error: " + ex.Message;
                }
                foreach (plotSheet sheet in job.sheets) Log(log, "  " + sheet.layoutname + ": " + sheet.result);
            }
            MergePdfs(jobs, log);

            File.WriteAllLines(Path.ChangeExtension(allJobsFile, ".log"), log);
            File.Delete(jobFile);
            File.Delete(script);
            File.Delete(allJobsFile);
            return 0;
        }

        static void Log(List<string> log, string line)
        {
            log.Add(line);
            Console.WriteLine(line);
        }

        /// <summary>
        /// Runs the console for one drawing and waits for it: <c>console /i drawing /s script</c>. Under Mono,
        /// Process.Start runs a .NET .exe through the runtime itself, as it does for this program started by the add-in.
        /// </summary>
        static int RunConsole(string console, string drawing, string script)
        {
            var info = new ProcessStartInfo(console, "/i \"" + drawing + "\" /s \"" + script + "\"") { UseShellExecute = false };
            using (Process process = Process.Start(info))
            {
                process.WaitForExit();
                return process.ExitCode;
            }
        }

        /// <summary>
        /// Plotted files that share a pdfDestination (a file name in the sheet's output folder) become one
        /// PDF, pages in item order with a bookmark per page; a lone file is renamed to the destination.
        /// </summary>
        static void MergePdfs(List<clsRun2Core> jobs, List<string> log)
        {
            var groups = jobs.SelectMany(job => job.sheets.Select(sheet => new { job, sheet }))
                .Where(x => !string.IsNullOrEmpty(x.sheet.pdfDestination) && x.sheet.result.StartsWith(Success))
                .GroupBy(x => Path.Combine(string.IsNullOrEmpty(x.sheet.outputfolder) ? Path.GetDirectoryName(x.job.drawingpath) : x.sheet.outputfolder,
                    x.sheet.pdfDestination), StringComparer.OrdinalIgnoreCase);
            foreach (var group in groups)
            {
                List<string> files = group.OrderBy(x => x.sheet.ID).Select(x => x.sheet.result.Substring(Success.Length)).ToList();
                try
                {
                    if (files.Count == 1)
                    {
                        if (!string.Equals(files[0], group.Key, StringComparison.OrdinalIgnoreCase))
                        {
                            if (File.Exists(group.Key)) File.Delete(group.Key);
                            File.Move(files[0], group.Key);
                        }
                    }
                    else
                    {
                        using (var merged = new PdfDocument())
                        {
                            var bookmarks = new List<string>();
                            foreach (string file in files)
                            {
                                using (PdfDocument input = PdfReader.Open(file, PdfDocumentOpenMode.Import))
                                    foreach (PdfPage page in input.Pages)
                                    {
                                        merged.AddPage(page);
                                        bookmarks.Add(Path.GetFileNameWithoutExtension(file));
                                    }
                            }
                            if (merged.PageCount >= 2)
                                for (int i = 0; i < merged.PageCount; i++) merged.Outlines.Add(bookmarks[i], merged.Pages[i], true);
                            merged.Save(group.Key);
                        }
                        foreach (string file in files) File.Delete(file);
                    }
                    Log(log, "PDF " + group.Key + ": " + Success + string.Join(", ", files.Select(Path.GetFileName)));
                }
                catch (Exception ex)
                {
                    Log(log, "PDF " + group.Key + ": Error: " + ex.Message);
                }
            }
        }
    }
}
