// Stand-in for the outside library "Ookii.Dialogs" (folder picker). Written from the add-in's
// callers only; it shows the WinForms FolderBrowserDialog underneath.
using System.ComponentModel;
using System.Windows.Forms;

namespace Ookii.Dialogs
{
    /// <summary>A folder picker with the members the add-in uses.</summary>
    public class VistaFolderBrowserDialog : Component
    {
        /// <summary>
        /// Flag the add-in sets once at start-up. It only matters for the native dialog of the real
        /// library; here it is kept and has no effect.
        /// </summary>
        public static bool skipsendkeys_tofix_setfilename_issue;

        public string SelectedPath { get; set; } = "";
        public string Description { get; set; } = "";
        public bool ShowNewFolderButton { get; set; } = true;

        public DialogResult ShowDialog(IWin32Window owner)
        {
            using (var dialog = new FolderBrowserDialog())
            {
                dialog.Description = Description ?? "";
                dialog.ShowNewFolderButton = ShowNewFolderButton;
                if (!string.IsNullOrEmpty(SelectedPath)) dialog.SelectedPath = SelectedPath;
                var result = owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner);
                if (result == DialogResult.OK) SelectedPath = dialog.SelectedPath ?? "";
                return result;
            }
        }
    }
}
