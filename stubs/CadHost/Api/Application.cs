// Stand-in for the CAD system's .NET API (Autodesk.AutoCAD.ApplicationServices, EditorInput, Windows):
// the application, its open documents, their editors (messages go to standard output) and windows.
// Works in-process without the host program: tests open drawings with DocumentManager.Open.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using AcRx = Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;
        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Core.Application.SetSystemVariable(name, value);
        public static Windows.Window MainWindow { get; } = new Windows.Window();
        /// <summary>The host's automation object: a plain object whose Path is the host program's folder.</summary>
        public static object AcadApplication { get; } = new HostApplicationObject();

        /// <summary>Runs the dialog's modal loop here, with the other windows disabled, and leaves the form
        /// only hidden when it ends, as the CAD system does: its controls keep their state until the caller is
        /// done with it. (Under Mono, ShowDialog destroys the form's handles when it returns, and a tree view
        /// then reports no selected node.) As a modal loop does, it raises Application.Idle whenever its queue
        /// is empty (under Mono, DoEvents does not), so work put off until Idle runs while the dialog is shown.
        /// A form that is not hidden but closed ends as Cancel.</summary>
        public static DialogResult ShowModalDialog(Form form)
        {
            Form[] others = System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f != form && f.Enabled).ToArray();
            foreach (Form f in others) f.Enabled = false;
            try
            {
                form.DialogResult = DialogResult.None;
                form.Show();
                while (form.Visible)
                {
                    System.Windows.Forms.Application.DoEvents();
                    System.Windows.Forms.Application.RaiseIdle(EventArgs.Empty);
                    System.Threading.Thread.Sleep(10);
                }
            }
            finally { foreach (Form f in others) f.Enabled = true; }
            return form.DialogResult == DialogResult.None ? DialogResult.Cancel : form.DialogResult;
        }
        /// <summary>Shows the form; it runs in the host program's message loop.</summary>
        public static void ShowModelessDialog(Form form) { form.Show(); }
    }

    public sealed class HostApplicationObject
    {
        public string Path => System.IO.Path.GetDirectoryName(typeof(Application).Assembly.Location);
    }

    public sealed class DocumentLock : IDisposable { public void Dispose() { } }

    public sealed class Document
    {
        internal Document(Database db, string name) { Database = db; Name = name; Editor = new Editor(); }
        public string Name { get; }
        public Database Database { get; }
        public Editor Editor { get; }
        public DocumentLock LockDocument() => new DocumentLock();

        /// <summary>Queues a command or lisp expression (several when separated by newlines) to run
        /// after the current command; the host program runs the queue.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            Core.Application.DocumentManager.MdiActiveDocument = this;
            foreach (string part in command.Split('\n'))
            {
                string line = part.Trim();
                if (line != "") Internal.CommandQueue.Enqueue(line);
            }
        }

        public void CloseAndDiscard() { Core.Application.DocumentManager.Close(this); }
    }

    public class DocumentCollectionEventArgs : EventArgs
    {
        public DocumentCollectionEventArgs(Document doc) { Document = doc; }
        public Document Document { get; }
    }
    public class DocumentDestroyedEventArgs : EventArgs { }
    public class DocumentActivationChangedEventArgs : EventArgs { }
    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
    public delegate void DocumentDestroyedEventHandler(object sender, DocumentDestroyedEventArgs e);

    /// <summary>The open documents; the active one is MdiActiveDocument.</summary>
    public sealed class DocumentCollection : IEnumerable
    {
        readonly List<Document> docs = new List<Document>();
        Document active;
        public event DocumentCollectionEventHandler DocumentBecameCurrent;
        public event DocumentDestroyedEventHandler DocumentDestroyed;

        public int Count => docs.Count;
        public Document MdiActiveDocument
        {
            get => active;
            set
            {
                if (value == active || (value != null && !docs.Contains(value))) return;
                active = value;
                DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(value));
            }
        }

        /// <summary>Opens a stand-in drawing and makes it active; an already open drawing is just activated.</summary>
        public Document Open(string fileName, bool forReadOnly)
        {
            string path = Path.GetFullPath(DrawingFile.ResolvePath(fileName));
            Document doc = docs.Find(d => string.Equals(d.Name, path, StringComparison.OrdinalIgnoreCase));
            if (doc == null)
            {
                var db = new Database(false, false);
                db.ReadDwgFile(path, FileShare.Read, true, "");
                doc = new Document(db, db.Filename);
                docs.Add(doc);
            }
            MdiActiveDocument = doc;
            return doc;
        }

        internal void Close(Document doc)
        {
            if (!docs.Remove(doc)) return;
            if (active == doc) { active = null; MdiActiveDocument = docs.Count > 0 ? docs[docs.Count - 1] : null; }
            DocumentDestroyed?.Invoke(this, new DocumentDestroyedEventArgs());
            if (active == null) DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(null));
        }

        /// <summary>Closes every document without saving (used by tests and the host at exit).</summary>
        public void CloseAll() { foreach (Document d in docs.ToArray()) Close(d); }

        public IEnumerator GetEnumerator() => docs.ToArray().GetEnumerator();
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        static readonly Dictionary<string, object> vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["ACADVER"] = "24.1s (stand-in)", ["_VERNUM"] = "24.1.0.0 (stand-in)", ["CMDECHO"] = (short)1,
        };

        /// <summary>Version variables, PSTYLEMODE of the active drawing, and whatever was set; an unknown name throws.</summary>
        public static object GetSystemVariable(string name)
        {
            Database db = DocumentManager.MdiActiveDocument?.Database;
            if (name.Equals("PSTYLEMODE", StringComparison.OrdinalIgnoreCase)) return (short)(db == null || db.PlotStyleMode ? 1 : 0);
            if (vars.TryGetValue(name, out object v)) return v;
            throw new AcRx.Exception(AcRx.ErrorStatus.InvalidInput, "Unknown system variable: " + name);
        }

        public static void SetSystemVariable(string name, object value) { vars[name] = value; }
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    /// <summary>The command line of a document: messages are written to standard output (Console.Out at the time of the call).</summary>
    public sealed class Editor
    {
        internal Editor() { }
        public void WriteMessage(string message)
        {
            Console.Out.Write(message);
            Console.Out.Flush();
        }
        /// <summary>The stand-in draws nothing, so there is no view to change.</summary>
        public void SetCurrentView(ViewTableRecord value) { }
    }
}

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>The host's main window; the host program sets its form, in-process use has none.</summary>
    public sealed class Window
    {
        public Form Form { get; internal set; }
        public void Focus() { Form?.Focus(); }
    }
}
