using System;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using EncodedStrings;

using System.IO;

namespace NorsaFen
{


    /// <summary>
    /// Entry point for the host project: hooks assembly resolution so shared helper libraries can
    /// be loaded from folders outside the probing path.
    /// </summary>
    public class LoadSharedDlls
    {
        // Contains any extra paths used for finding dlls, typically set by the final add-in project after the import.
        public static List<string> ExtraFolders = new List<string>();

        /// <summary>
        /// Calling this again only replaces the stored assembly. The handler stays attached once.
        /// </summary>
        public static void Patch( AppDomain domain, Assembly exe_assembly)
        {
            // Initialize the patch
            AssemblyLoading.AssemblyResolver.Attach(domain, exe_assembly);
        }
    }
}

namespace AssemblyLoading
{
    /// <summary>
    /// VB module: all members are static and there is never an instance.
    /// </summary>
    [StandardModule]
    internal sealed class AssemblyResolver
    {
        // The assembly to be loaded (our own dll)
        private static Assembly executingAssembly;


// Patch did run
private static bool isAttached;

        // Hooks the assembly resolve event once
        public static void Attach(AppDomain domain = null, Assembly exeAssembly = null)
        {
            // Set the values to the executing assembly if required
            if (domain == null)
            {
                // Defaults let callers attach with no arguments to the current domain and this
                // assembly.
                domain = AppDomain.CurrentDomain;
            }
            if (exeAssembly == null)
            {
                // Called again later, this replaces the assembly whose references are read, but
                // the event is never hooked twice.
                exeAssembly = Assembly.GetExecutingAssembly();
            }
            // Store the assembly
            executingAssembly = exeAssembly;
            // Was loaded before?
            if (!isAttached)
            {
                // Only initialize once
                isAttached = true;
                // Hook the event if not
                domain.AssemblyResolve += new ResolveEventHandler(OnAssemblyResolve);
            }
        }

        /// <summary>
        /// Returns the program files folder, shortened by the length of a fixed suffix when the
        /// path matches a pattern. Several lookup paths below rely on this root.
        /// </summary>
        private static string GetProgramFilesFolder()
        {
            // Get the program files folder
            string programfiles_path = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);

            // The amount removed is the length of a second table string, so the pattern and that
            // suffix have to stay consistent.
            if (Operators.LikeString(programfiles_path, StringTable.StringAt37(), CompareMethod.Binary))
                programfiles_path = Strings.Left(programfiles_path, checked(programfiles_path.Length - StringTable.StringAt38().Length));
            return programfiles_path;
        }


        // Event - a new assembly is required
        private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
        {
            // Declared outside the try so the finally block can dispose it.
            List<string>.Enumerator extraFolders = default;

            // Get our referenced assemblies
            AssemblyName[] referenced_assemblies = executingAssembly.GetReferencedAssemblies();

            // Find the particular assembly
            Assembly result;
            // A name requested without the separator string (a short name) is taken whole.
            int separatorIndex = args.Name.IndexOf(StringTable.StringAt39());
            String DLLName = separatorIndex < 0 ? args.Name : args.Name.Substring(0, separatorIndex);

            // Localized string dll files:
            if (DLLName.EndsWith(StringTable.StringAt40()))
            {
                // Ignore all localized assembly loading
               result = null;

            }
            // Localized screen shots dll files:
            else if (DLLName.EndsWith(StringTable.StringAt41()))
            {
                // Ignore all localized assembly loading
                result = null;

            }
            // Not a string file
            else
            {

                // Lookup order: the add-in folder, then each folder listed in the settings file,
                // the program data subfolder, the program files subfolder, a subfolder of the
                // parent folder, a subfolder of the add-in folder, and finally ExtraFolders. The
                // first existing file wins.
                String SourcePath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                // Get the settings from the all users folder
                string programdata_folder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string programfiles_path = GetProgramFilesFolder();
                // Get the current user's application data folder
                string appdata_folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

                // Try to find in this folder
                string DLLFilePath = System.IO.Path.Combine(SourcePath, DLLName + StringTable.StringAt42());

                // The settings file is read only when the DLL is not directly beside the add-in.
                if(!File.Exists(DLLFilePath))
                { 
                // Try to find the settings file
                string pelredex_settings_file_path = System.IO.Path.Combine(SourcePath, StringTable.StringAt43());
                // Settings file found
                if (System.IO.File.Exists(pelredex_settings_file_path))
                {
                    // A failure to open or read the settings file is swallowed and the later
                    // fallbacks still run.
                    try
                    {

                        // Open the options file
                        FileStream f_stream = new FileStream(pelredex_settings_file_path, FileMode.Open, FileAccess.Read);
                        // Disposing the reader also closes the FileStream.
                        using (StreamReader sr = new StreamReader(f_stream))
                        {
                        List<string> paths = new List<string>();
                        // Read each line and parse the data
                        while (true)
                        {
                            // End of the file?
                            if (sr.EndOfStream) break;
                            String line = sr.ReadLine();
                            line = line.Trim();
                            // Lower-casing happens before the placeholder replacement, so a
                            // placeholder matches only in its lower-case form. The substituted
                            // folder paths keep their own case.
                            line = line.ToLower();
                            line = line.Replace(StringTable.StringAt44(), programdata_folder);
                            line = line.Replace(StringTable.StringAt45(), programfiles_path);
                            line = line.Replace(StringTable.StringAt46(), appdata_folder);

                            // Malformed lines are ignored one by one, so one bad entry does not
                            // end the scan.
                            try
                            {
                                // Path exists?
                                if (System.IO.Directory.Exists(line))
                                {
                                    // When the file is absent, DLLFilePath keeps this candidate.
                                    // Each fallback below replaces it only after File.Exists
                                    // fails.
                                    DLLFilePath = System.IO.Path.Combine(line, DLLName + StringTable.StringAt42());
                                    // Found the dll - done
                                    if (System.IO.File.Exists(DLLFilePath))
                                        break;
                                }
                            }
                            catch (Exception ex)
                            {
                                ProjectData.SetProjectError(ex);
                                ProjectData.ClearProjectError();
                            }
                        }
                        }
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        // Ignore any errors - default is used
                        ProjectData.ClearProjectError();
                    }
                }

                }

                // Try to find the dll in the program data folder
                if (!File.Exists(DLLFilePath))
                    DLLFilePath = Path.Combine(programdata_folder, StringTable.StringAt47(), StringTable.StringAt48(), DLLName + StringTable.StringAt42());

                // Try to find the dll in the program files folder of the main drive (for 32bit installations)
                if (!File.Exists(DLLFilePath))
                    DLLFilePath = Path.Combine(GetProgramFilesFolder() , StringTable.StringAt47(), StringTable.StringAt48(), DLLName + StringTable.StringAt42());

                // Try to find the dll in the parent folder
                if (!File.Exists(DLLFilePath))
                    DLLFilePath = Path.Combine(Path.GetDirectoryName(SourcePath) , StringTable.StringAt48() , DLLName + StringTable.StringAt42());

                // Try to find the dll in the same folder
                if (!File.Exists(DLLFilePath))
                    DLLFilePath = Path.Combine(SourcePath , StringTable.StringAt48() , DLLName + StringTable.StringAt42());
              
                // Try to find the DLLs in the extra paths
                if (!File.Exists(DLLFilePath))
                {

                    // Search in the extra folders
                    try
                    {
                        // With an empty list the loop does not run and DLLFilePath keeps its last
                        // candidate.
                        extraFolders = NorsaFen.LoadSharedDlls.ExtraFolders.GetEnumerator();
                        while (extraFolders.MoveNext())
                        {
                        string ExtraFolder = extraFolders.Current;
                            // Assume DLL Name
                            DLLFilePath = Path.Combine(ExtraFolder, DLLName + StringTable.StringAt42());
                            if (File.Exists(DLLFilePath))
                                break;
                        }
                    }
                    finally
                    {
                        // List<T>.Enumerator is a struct, and disposing it here keeps the
                        // try/finally shape of a foreach.
                        extraFolders.Dispose();
                    }
                }
                // At last - the dll path was found
                if (File.Exists(DLLFilePath))
                {
                    // Load the dll from file
                    result = Assembly.LoadFrom(DLLFilePath);
                }
                else
                {
                    // Returning null lets the runtime keep searching through other handlers, or
                    // else fail the load.
                    result = null;
                }




            }
            // Return the assembly (or null)
            return result;
        }
    }
}
