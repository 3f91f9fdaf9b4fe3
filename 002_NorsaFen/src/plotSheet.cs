namespace NorsaFen
{
    /// <summary>
    /// One output of a job: a layout, or a title block of a layout plotted by window, and where its
    /// file goes. The background publish fills it in (frmDSTPublish.BuildPlotRequests) and
    /// clsRun2Core.Run writes result back.
    /// </summary>
    public class plotSheet
    {
        /// <summary>Position of the item among the checked items of the publish tree.</summary>
        public int ID;
        public string layoutname = "";
        /// <summary>Handle (hexadecimal) of the layout; used when no layout has the name.</summary>
        public string layoutnamehandle = "";
        /// <summary>Handle (hexadecimal) of a title block insert; when set, its extents are plotted as a window.</summary>
        public string titleblockhandle = "";
        /// <summary>File name without extension; the plotter's extension (.pdf) is added.</summary>
        public string outputfilename = "";
        /// <summary>Output folder; empty means the drawing's folder.</summary>
        public string outputfolder = "";
        /// <summary>Optional path below the output folder.</summary>
        public string subfolders = "";
        /// <summary>File name of the merged PDF this output belongs to (merging is done by the caller).</summary>
        public string pdfDestination = "";
        /// <summary>Written by the run: "Success: " and the plotted file, or "Error: " and the reason.</summary>
        public string result = "";
    }
}
