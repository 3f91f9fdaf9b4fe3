// Stand-in for the outside library "_7cadAppForm" (project documents: New/Open/Save/Save As/Close
// with file dialogs, an editor binding, JSON files). Written from the add-in's callers only.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json;

namespace _7cadAppForm
{
    /// <summary>A document kept in a file. Subclasses read and write the file.</summary>
    public class Document0
    {
        /// <summary>
        /// Makes a document for <paramref name="filepath"/>. When that file exists it is read at once
        /// through <see cref="Read"/>; otherwise the document is new (untitled).
        /// </summary>
        public Document0(string filepath, object parent, bool lockFile)
        {
            FilePath = filepath ?? "";
            if (FilePath.Length > 0 && File.Exists(FilePath))
            {
                if (!Read(FilePath)) throw new IOException("The file could not be read: " + FilePath);
                IsUntitled = false;
            }
            else
            {
                IsUntitled = true;
            }
            Modified = false;
        }

        public string FilePath { get; private set; }
        public string FileName => Path.GetFileName(FilePath);

        /// <summary>True until the document has been read from or written to a file.</summary>
        public bool IsUntitled { get; private set; }

        public bool Modified { get; set; }

        /// <summary>Reads the document from <paramref name="filepath"/>; False when it could not.</summary>
        protected virtual bool Read(string filepath) => true;

        /// <summary>Writes the document to <paramref name="newfilelocation"/>; False when it could not.</summary>
        protected virtual bool Write(string newfilelocation) => false;

        /// <summary>Writes to <paramref name="path"/> and, on success, makes it the document's file.</summary>
        internal bool WriteTo(string path)
        {
            var folder = Path.GetDirectoryName(Path.GetFullPath(path));
            if (!string.IsNullOrEmpty(folder)) Directory.CreateDirectory(folder);
            if (!Write(path)) return false;
            FilePath = path;
            IsUntitled = false;
            Modified = false;
            return true;
        }
    }

    /// <summary>
    /// The open documents of one kind and the file commands on them. The file dialogs use the
    /// filters given to the constructor.
    /// </summary>
    public abstract class Document0s<T> where T : Document0
    {
        private readonly List<T> _documents = new List<T>();
        private T _active;
        private int _untitledCount;

        /// <param name="singleDocument">Opening or making a document closes the one open (the add-in passes True).</param>
        /// <param name="fileFilters">Dialog filters such as "Project|*.prj"; the first gives the extension.</param>
        public Document0s(bool singleDocument, string[] fileFilters, bool lockFiles)
        {
            FileFilters = (fileFilters ?? new string[0]).Where(f => !string.IsNullOrEmpty(f)).ToArray();
        }

        public string[] FileFilters { get; }
        public IReadOnlyList<T> Documents => _documents;

        /// <summary>The filter string for the file dialogs.</summary>
        public string DialogFilter
        {
            get
            {
                var parts = new List<string>(FileFilters);
                parts.Add("All files|*.*");
                return string.Join("|", parts);
            }
        }

        /// <summary>Extension (with the dot) of the first filter, or "".</summary>
        public string DefaultExtension
        {
            get
            {
                if (FileFilters.Length == 0) return "";
                var pattern = FileFilters[0].Split('|').Skip(1).FirstOrDefault() ?? "";
                pattern = pattern.Split(';')[0].Trim();
                var ext = Path.GetExtension(pattern);
                return ext.Contains("*") ? "" : ext;
            }
        }

        public T ActiveDocument
        {
            get => _active;
            set
            {
                if (value != null && !_documents.Contains(value)) _documents.Add(value);
                _active = value;
            }
        }

        /// <summary>Makes the document object for a path.</summary>
        protected abstract T NewDoc0(string filepath, Document0s<T> parent, bool @lock = false);

        /// <summary>Adds a new untitled document and makes it active.</summary>
        public T New()
        {
            _untitledCount++;
            var doc = NewDoc0("Untitled" + _untitledCount + DefaultExtension, this);
            doc.Modified = false;
            ActiveDocument = doc;
            return doc;
        }

        /// <summary>Opens <paramref name="path"/> and makes it active.</summary>
        public T Open(string path)
        {
            var full = Path.GetFullPath(path);
            if (!File.Exists(full)) throw new FileNotFoundException("File not found: " + full, full);
            var doc = NewDoc0(full, this);
            doc.Modified = false;
            ActiveDocument = doc;
            return doc;
        }

        /// <summary>Asks for a file with the open dialog; Nothing when cancelled.</summary>
        public string AskOpenPath()
        {
            using (var dialog = new OpenFileDialog())
            {
                dialog.Filter = DialogFilter;
                dialog.CheckFileExists = true;
                dialog.Multiselect = false;
                return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : null;
            }
        }

        /// <summary>Asks for a file name with the save dialog; Nothing when cancelled.</summary>
        public string AskSavePath(T doc)
        {
            using (var dialog = new SaveFileDialog())
            {
                dialog.Filter = DialogFilter;
                dialog.AddExtension = true;
                dialog.OverwritePrompt = true;
                var ext = DefaultExtension;
                if (ext.Length > 0) dialog.DefaultExt = ext.TrimStart('.');
                if (doc != null)
                {
                    dialog.FileName = doc.FileName;
                    if (!doc.IsUntitled)
                    {
                        var folder = Path.GetDirectoryName(doc.FilePath);
                        if (!string.IsNullOrEmpty(folder)) dialog.InitialDirectory = folder;
                    }
                }
                return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : null;
            }
        }

        /// <summary>Writes a document to its own file. An untitled one cannot be saved this way.</summary>
        public bool Save(T doc)
        {
            if (doc == null) return false;
            if (doc.IsUntitled) return false;
            if (!doc.Modified && File.Exists(doc.FilePath)) return true;
            return doc.WriteTo(doc.FilePath);
        }

        /// <summary>Writes a document to <paramref name="path"/>, which becomes its file.</summary>
        public bool SaveAs(T doc, string path)
        {
            if (doc == null || string.IsNullOrEmpty(path)) return false;
            return doc.WriteTo(Path.GetFullPath(path));
        }

        /// <summary>Removes a document (without saving).</summary>
        public void Close(T doc)
        {
            if (doc == null) return;
            _documents.Remove(doc);
            if (ReferenceEquals(_active, doc)) _active = _documents.LastOrDefault();
        }
    }

    /// <summary>
    /// Binds a <see cref="Document0s{T}"/> to an editor (a form): the file commands and the transfer
    /// between editor and document. Before a save the editor is loaded into the document; after New
    /// or Open the document is loaded into the editor.
    /// </summary>
    public class Document0Controls<T> where T : Document0
    {
        public Document0s<T> mDocument0s;

        /// <summary>Save modified documents without asking when they are closed (the add-in turns it off).</summary>
        public bool AutoSave { get; set; }

        /// <summary>
        /// The add-in runs the commands itself: it passes Nothing for every button, menu item and owner form.
        /// </summary>
        public Document0Controls(Document0s<T> documents,
                                 Component newCommand, Component openCommand, Component saveCommand,
                                 Component saveAsCommand, Component closeCommand,
                                 Component newMenuItem, Component openMenuItem, Component saveMenuItem,
                                 Component saveAsMenuItem, Component closeMenuItem,
                                 Form ownerForm)
        {
            mDocument0s = documents ?? throw new ArgumentNullException(nameof(documents));
        }

        public T ActiveDocument
        {
            get => mDocument0s.ActiveDocument;
            set => mDocument0s.ActiveDocument = value;
        }

        /// <summary>Copies the editor's state into the document.</summary>
        public virtual void LoadEditorToDocument(T doc = null) { }

        /// <summary>Shows the document's state in the editor.</summary>
        public virtual void LoadDocumentToEditor(T doc = null) { }

        /// <summary>Closes what must be closed (asking to save changes), then makes a new document.</summary>
        public void ClickNew()
        {
            if (!CloseAll()) return;
            var doc = mDocument0s.New();
            LoadDocumentToEditor(doc);
        }

        /// <summary>Asks for a file, opens it and shows it in the editor. The documents open before are
        /// closed only once the file has been read: a file that cannot be read leaves them as they were.</summary>
        public void ClickOpen()
        {
            var path = mDocument0s.AskOpenPath();
            if (path == null) return;
            var before = ActiveDocument;
            var others = mDocument0s.Documents.ToList();
            T doc;
            try
            {
                doc = mDocument0s.Open(path);
            }
            catch (Exception ex)
            {
                ShowError("The file could not be opened: " + path + Environment.NewLine + ex.Message);
                return;
            }
            foreach (var old in others)
            {
                if (!CloseOne(old)) { mDocument0s.Close(doc); ActiveDocument = before; return; }
            }
            LoadDocumentToEditor(doc);
        }

        /// <summary>Saves the active document (asking for a name when it has none yet).</summary>
        public void ClickSave()
        {
            var doc = ActiveDocument;
            if (doc == null) return;
            LoadEditorToDocument(doc);
            if (doc.IsUntitled) { SaveAsAfterLoad(doc); return; }
            try
            {
                if (!mDocument0s.Save(doc)) ShowError("The file could not be saved: " + doc.FilePath);
            }
            catch (Exception ex)
            {
                ShowError("The file could not be saved: " + doc.FilePath + Environment.NewLine + ex.Message);
            }
        }

        /// <summary>Saves the active document under a name asked for.</summary>
        public void ClickSaveAs()
        {
            var doc = ActiveDocument;
            if (doc == null) return;
            LoadEditorToDocument(doc);
            SaveAsAfterLoad(doc);
        }

        private bool SaveAsAfterLoad(T doc)
        {
            var path = mDocument0s.AskSavePath(doc);
            if (path == null) return false;
            try
            {
                if (mDocument0s.SaveAs(doc, path)) return true;
                ShowError("The file could not be saved: " + path);
            }
            catch (Exception ex)
            {
                ShowError("The file could not be saved: " + path + Environment.NewLine + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Closes every document; for a modified one the user is asked. Returns False when the user
        /// cancelled.
        /// </summary>
        public bool CloseAll()
        {
            foreach (var doc in mDocument0s.Documents.ToList())
            {
                if (!CloseOne(doc)) return false;
            }
            return true;
        }

        private bool CloseOne(T doc)
        {
            if (doc.Modified)
            {
                var previous = ActiveDocument;
                mDocument0s.ActiveDocument = doc;
                DialogResult answer = Toolbox.Commons1.suppressedUI ? DialogResult.No
                    : MessageBox.Show("Save changes to " + doc.FileName + "?", Toolbox.MessageBoxX.Title ?? "", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if (answer == DialogResult.Cancel) { mDocument0s.ActiveDocument = previous; return false; }
                if (answer == DialogResult.Yes)
                {
                    LoadEditorToDocument(doc);
                    bool saved;
                    try { saved = doc.IsUntitled ? SaveAsAfterLoad(doc) : mDocument0s.Save(doc); }
                    catch (Exception ex) { ShowError(ex.Message); saved = false; }
                    if (!saved) { mDocument0s.ActiveDocument = previous; return false; }
                }
                mDocument0s.ActiveDocument = previous;
            }
            mDocument0s.Close(doc);
            return true;
        }

        private void ShowError(string text)
        {
            if (Toolbox.Commons1.suppressedUI) { Console.Error.WriteLine(text); return; }
            MessageBox.Show(text, Toolbox.MessageBoxX.Title ?? "", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
    }

    /// <summary>JSON files (Newtonsoft.Json).</summary>
    public static class Json
    {
        /// <summary>
        /// Reads a new object of <paramref name="type"/> from the JSON file <paramref name="path"/>.
        /// Returns Nothing when the file is missing or empty; invalid JSON throws.
        /// </summary>
        public static object JsonSerialize_New(Type type, string path, JsonSerializerSettings settings = null)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path)) return null;
            var text = File.ReadAllText(path);
            if (string.IsNullOrWhiteSpace(text)) return null;
            return JsonConvert.DeserializeObject(text, type, settings ?? new JsonSerializerSettings());
        }

        /// <summary>Writes <paramref name="obj"/> as <paramref name="type"/> to the JSON file <paramref name="path"/>.</summary>
        public static void JasonSerialize_ToFile(object obj, Type type, string path, bool indented = true)
        {
            var folder = Path.GetDirectoryName(Path.GetFullPath(path));
            if (!string.IsNullOrEmpty(folder)) Directory.CreateDirectory(folder);
            var text = JsonConvert.SerializeObject(obj, type, indented ? Formatting.Indented : Formatting.None,
                                                   new JsonSerializerSettings { ReferenceLoopHandling = ReferenceLoopHandling.Ignore });
            File.WriteAllText(path, text);
        }
    }
}
