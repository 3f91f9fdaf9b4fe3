/*
 * Defines an AutoCAD command that runs a batch job described in a JSON file kept in the
 * application folder. It first activates four libraries, then loads the job, runs it, and writes
 * the job back to the same file. A separate helper tests whether a path string can be turned into
 * a FileInfo, and reports any failure to the command line.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Microsoft.VisualBasic.CompilerServices;
using Exception = System.Exception;
using System.IO;
using EncodedStrings;

namespace NorsaFen

{
    public class md_Commands
    {
       /// <summary>
       /// Registered in the JTBWPLUGINS group under the global name accoreJTBBATCHPUBLISH.
       /// CommandFlags.Session runs it in the application context rather than in a single document.
       /// </summary>
       [CommandMethod("JTBWPLUGINS", "accoreJTBBATCHPUBLISH", CommandFlags.Session)]
        public static void PublishDST()
        {

            string jsonfile = clsRun2Core.inputjsonfilepath;
            // Path.Combine returns jsonfile as it is when the stored name is already an absolute
            // path; otherwise the name is resolved under the application folder.
            jsonfile = System.IO.Path.Combine(clsRun2Core.GetAppFolderPath(), jsonfile);
            // Activate the required libraries
            PrepareDlls();
            // Load the config from json
            clsRun2Core job = clsRun2Core.FromFile(jsonfile);
            // Run the batch creation
            job.Run();
            // Save anything back to the json file
            job.Save2File(jsonfile);
        }
        /// <summary>
        /// Calls Activate on each of the four classes with the same argument, one after another.
        /// </summary>
        private static void PrepareDlls()
        {
            BrimeBex.Commons1.Activate(StringTable.StringAt35());
            BrimeBex.Commons2.Activate(StringTable.StringAt35());
            Toolbox.Commons1.Activate(StringTable.StringAt35());
            BrimeBex.Plot.Activate(StringTable.StringAt35());
        }
        /// <summary>
        /// Returns true only when the FileInfo constructor accepts the path. It does not check
        /// whether the file exists. Every failure is reported and swallowed, so the method returns
        /// false instead of throwing.
        /// </summary>
        public static bool CheckValidFileName(string filepath)
        {
            FileInfo fileInfo = null;
            try
            {

                fileInfo = new FileInfo(filepath);
            }
            catch (ArgumentException ex)      //if the input path is NULL
            {
                ProjectData.SetProjectError(ex);
                if (BrimeBex.Commons1.ThisEditor() != null)
                {
                    // Written only when an editor is available, with StringAt36 placed in front of
                    // the exception text.
                    BrimeBex.Commons1.ThisEditor().WriteMessage(StringTable.StringAt36() + ex.Message);
                }

                ProjectData.ClearProjectError();
            }
                catch (PathTooLongException ex)
            {
                ProjectData.SetProjectError(ex);
                if (BrimeBex.Commons1.ThisEditor() != null)
                {
                    BrimeBex.Commons1.ThisEditor().WriteMessage(StringTable.StringAt36() + ex.Message);
                }

                ProjectData.ClearProjectError();
            }
            catch (NotSupportedException ex)
            {
                ProjectData.SetProjectError(ex);

                if (BrimeBex.Commons1.ThisEditor() != null)
                {
                    BrimeBex.Commons1.ThisEditor().WriteMessage(StringTable.StringAt36() + ex.Message);
                }

                ProjectData.ClearProjectError();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                if (BrimeBex.Commons1.ThisEditor() != null)
                {
                    BrimeBex.Commons1.ThisEditor().WriteMessage(StringTable.StringAt36() + ex.Message);
                }
                ProjectData.ClearProjectError();
            }

            // fileInfo stays null whenever any catch block ran.
            return fileInfo != null;
        }
    }
}
