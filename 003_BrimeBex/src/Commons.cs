using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Microsoft.VisualBasic.CompilerServices;
using CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace BrimeBex
{
    /// <summary>
    /// Shortcuts to the current drawing, transactions and drawing opening, shared by every part.
    /// VB callers use the members without qualifying them, hence StandardModule.
    /// </summary>
    [StandardModule]
    public static class Commons1
    {
        public const string ProjectNumberField = "Project Number";
        public const string ProjectNameField = "Project Name";
        public const string ProjectPhaseField = "Project Phase";
        public const string ProjectMilestoneField = "Project Milestone";

        /// <summary>Nothing is gated on the key.</summary>
        public static void Activate(string key) { }

        public static Document ThisDocument() => CoreApp.DocumentManager.MdiActiveDocument;
        public static Database ThisDatabase() => ThisDocument()?.Database;
        public static Editor ThisEditor() => ThisDocument()?.Editor;

        /// <summary>File name of the database, or of the current drawing when db is null; "" without either.</summary>
        public static string ThisFileName(Database db = null) => (db ?? ThisDatabase())?.Filename ?? "";

        /// <summary>Starts a transaction on the database, or on the current drawing when db is null.</summary>
        public static Transaction NewTrans(Database db = null)
        {
            db = db ?? ThisDatabase() ?? throw new InvalidOperationException("No drawing is active.");
            return db.TransactionManager.StartTransaction();
        }

        /// <summary>
        /// The database of an open document with this path (returned in lockingDocument), else the drawing
        /// read into a new database without a document, which the caller disposes.
        /// </summary>
        public static Database OpenDwgAsHiddenDatabase(string dwgPath, ref Document lockingDocument)
        {
            string full = Path.GetFullPath(dwgPath);
            foreach (Document doc in CoreApp.DocumentManager)
                if (string.Equals(Path.GetFullPath(doc.Name), full, StringComparison.OrdinalIgnoreCase))
                {
                    lockingDocument = doc;
                    return doc.Database;
                }
            lockingDocument = null;
            var db = new Database(false, true);
            db.ReadDwgFile(dwgPath, FileShare.Read, true, "");
            return db;
        }

        /// <summary>Opens the drawing as a document (or activates it when already open) and returns it.</summary>
        public static Document OpenDrawing(string dwgPath, bool readOnly) => CoreApp.DocumentManager.Open(dwgPath, readOnly);

        static readonly Dictionary<string, object> savedVars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Sets a system variable, keeping its first old value for ReSetVars.</summary>
        public static void SetVar(string name, object value)
        {
            if (!savedVars.ContainsKey(name)) savedVars[name] = CoreApp.GetSystemVariable(name);
            CoreApp.SetSystemVariable(name, value);
        }

        /// <summary>Puts back every variable changed through SetVar.</summary>
        public static void ReSetVars()
        {
            foreach (var kv in savedVars) CoreApp.SetSystemVariable(kv.Key, kv.Value);
            savedVars.Clear();
        }

        /// <summary>The object with this hexadecimal handle in the drawing, or ObjectId.Null.</summary>
        public static ObjectId Handent(string handle, AcadDrawing drawing)
        {
            try { return drawing.Database.GetObjectId(false, new Handle(Convert.ToInt64(handle, 16)), 0); }
            catch (Exception) { return ObjectId.Null; }
        }
    }

    /// <summary>Form settings kept as text, and a file extension.</summary>
    public static class Commons2
    {
        public const string DwfExtension = ".dwf";

        public static void Activate(string key) { }

        /// <summary>
        /// One line per control: name, tab, value (Checked of check boxes, else Text); a first line "form"
        /// holds the form's bounds.
        /// </summary>
        public static string SaveToText(Form form, List<Control> controls)
        {
            var lines = new List<string> { "form\t" + string.Join(",", form.Bounds.X, form.Bounds.Y, form.Bounds.Width, form.Bounds.Height) };
            foreach (Control c in controls)
                lines.Add(c.Name + "\t" + (c is CheckBox cb ? cb.Checked.ToString() : c.Text.Replace("\n", " ").Replace("\t", " ")));
            return string.Join("\n", lines);
        }

        /// <summary>Restores every control SaveToText wrote (the caller passes no list). Unknown names are skipped.</summary>
        public static void LoadFromText(Form form, string text, List<Control> controls)
        {
            foreach (string line in (text ?? "").Split('\n'))
            {
                string[] f = line.Split('\t');
                if (f.Length < 2) continue;
                if (f[0] == "form")
                {
                    int[] b = f[1].Split(',').Select(s => int.TryParse(s, out int v) ? v : 0).ToArray();
                    if (b.Length == 4 && b[2] > 0 && b[3] > 0) { form.StartPosition = FormStartPosition.Manual; form.Bounds = new System.Drawing.Rectangle(b[0], b[1], b[2], b[3]); }
                    continue;
                }
                Control c = form.Controls.Find(f[0], true).FirstOrDefault();
                if (c == null) continue;
                if (c is CheckBox cb) cb.Checked = f[1] == bool.TrueString;
                else c.Text = f[1];
            }
        }
    }

    /// <summary>A database with the transaction it is read in, and shortcuts to its tables.</summary>
    public class AcadDrawing
    {
        public AcadDrawing(Database db, Transaction tran) { Database = db; Transaction = tran; }
        public Database Database { get; }
        public Transaction Transaction { get; }
        /// <summary>The open document of this database, or null for a side database.</summary>
        public Autodesk.AutoCAD.ApplicationServices.Document Document => Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Cast<Autodesk.AutoCAD.ApplicationServices.Document>().FirstOrDefault(d => d.Database == Database);
        public DBDictionary Layouts(OpenMode mode) => (DBDictionary)Transaction.GetObject(Database.LayoutDictionaryId, mode);
        public BlockTable Blocks(OpenMode mode) => (BlockTable)Transaction.GetObject(Database.BlockTableId, mode);
        public LayerTable Layers(OpenMode mode) => (LayerTable)Transaction.GetObject(Database.LayerTableId, mode);

        /// <summary>The current layout when this is the working database, else the first paper layout by tab order.</summary>
        public Layout CurLayout(OpenMode mode)
        {
            if (HostApplicationServices.WorkingDatabase == Database)
                return (Layout)Transaction.GetObject(LayoutManager.Current.GetLayoutId(LayoutManager.Current.CurrentLayout), mode);
            return Layouts(mode).Select(e => (Layout)Transaction.GetObject(e.Value, mode)).OrderBy(l => l.ModelType).ThenBy(l => l.TabOrder).First();
        }
    }
}
