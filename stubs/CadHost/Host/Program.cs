// Stand-in for the CAD host program. Command line:
//   CadHost.exe [/load <add-in.dll>]... [<drawing.dwg>]... [/c "<command or (lisp call)>"]...
//   CadHost.exe [/load <add-in.dll>]... /i <drawing.dwg> /s <script file>   (console mode; /console may stand before /i)
// It loads add-ins like the CAD system does, opens the drawings, runs the /c lines, then each line typed
// on standard input (and whatever SendStringToExecute queued, after the current command). Windows run in
// its WinForms message loop; at the end of standard input it exits once no window is open. /console runs
// the script's lines for one drawing without any window and exits.
// Lines: a registered command (case ignored; a leading _ . - + is dropped when needed), a lisp call
// "(name arg ...)" of a registered lisp function (strings, numbers, nil, T, quoted lists; the result is
// printed in lisp form), or a built-in: NETLOAD <dll>, OPEN <drawing>, QSAVE (saves the active drawing),
// QUIT / EXIT, (load "file.lsp") (runs the file's lines that are known commands or lisp calls).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace CadHost
{
    internal static class Program
    {
        static readonly Dictionary<string, MethodInfo> commands = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
        static readonly Dictionary<string, MethodInfo> lispFunctions = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
        static readonly Dictionary<Type, object> instances = new Dictionary<Type, object>();
        static readonly List<IExtensionApplication> started = new List<IExtensionApplication>();
        static readonly Queue<string> pending = new Queue<string>();
        static bool busy, inputEnded, quit;
        static ApplicationContext loop;
        static Form mainForm;
        static readonly LineWriter output = new LineWriter(Console.Out);

        /// <summary>Standard output that knows whether the last character ended a line.</summary>
        sealed class LineWriter : TextWriter
        {
            readonly TextWriter inner;
            public LineWriter(TextWriter inner) { this.inner = inner; }
            public bool AtLineStart { get; private set; } = true;
            public override System.Text.Encoding Encoding => inner.Encoding;
            public override void Write(char value) { lock (inner) { inner.Write(value); AtLineStart = value == '\n'; } }
            public override void Write(string value) { if (string.IsNullOrEmpty(value)) return; lock (inner) { inner.Write(value); AtLineStart = value.EndsWith("\n"); } }
            public override void Flush() { inner.Flush(); }
        }

        [STAThread]
        static int Main(string[] args)
        {
            var loads = new List<string>(); var drawings = new List<string>(); var lines = new List<string>();
            string consoleDwg = null, script = null; bool console = false;
            for (int i = 0; i < args.Length; i++)
            {
                string a = args[i], next = i + 1 < args.Length ? args[i + 1] : null;
                switch (a.ToLowerInvariant())
                {
                    case "/load": loads.Add(next); i++; break;
                    case "/c": lines.Add(next); i++; break;
                    case "/console": console = true; break;
                    case "/i": consoleDwg = next; console = true; i++; break;
                    case "/s": script = next; i++; break;
                    default:
                        if (a.StartsWith("/") && !File.Exists(a)) { Console.Error.WriteLine("Unknown option " + a); return 2; }
                        drawings.Add(a); break;
                }
            }
            Console.SetOut(output);
            Console.WriteLine("CadHost (stand-in for the CAD host program)");

            if (console)
            {
                if (consoleDwg == null || script == null) { Console.Error.WriteLine("Usage: CadHost.exe /console /i <drawing> /s <script>"); return 2; }
                Open(consoleDwg);
                foreach (string dll in loads) NetLoad(dll);
                foreach (string line in File.ReadAllLines(script).Concat(lines)) { if (quit) break; Submit(line); }
                Shutdown();
                return 0;
            }

            mainForm = new Form { Text = "CadHost", ShowInTaskbar = false };
            IntPtr handle = mainForm.Handle;   // created but never shown: it only carries marshalled input
            Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Form = mainForm;
            loop = new ApplicationContext();
            // Add-ins load once the drawings are open, as the CAD system loads them into a session.
            foreach (string dwg in drawings) mainForm.BeginInvoke(new Action(() => Open(dwg)));
            foreach (string dll in loads) mainForm.BeginInvoke(new Action(() => NetLoad(dll)));
            foreach (string line in lines) mainForm.BeginInvoke(new Action(() => Submit(line)));
            var reader = new Thread(() =>
            {
                string line;
                while ((line = Console.In.ReadLine()) != null) { string l = line; mainForm.BeginInvoke(new Action(() => Submit(l))); }
                mainForm.BeginInvoke(new Action(() => { inputEnded = true; CheckExit(); }));
            }) { IsBackground = true };
            reader.Start();
            var timer = new System.Windows.Forms.Timer { Interval = 250 };
            // Strings sent with SendStringToExecute from a window (no command running) run once the host is idle.
            timer.Tick += (s, e) => { if (!busy && CommandQueue.Count > 0) Submit(""); CheckExit(); };
            timer.Start();
            // An exception in a window's event reaches the command line, as the CAD system reports it, and the session goes on.
            System.Windows.Forms.Application.ThreadException += (s, e) => Console.WriteLine("; error: " + e.Exception.Message);
            System.Windows.Forms.Application.Run(loop);
            timer.Stop();
            Shutdown();
            return 0;
        }

        static void CheckExit()
        {
            if (busy || pending.Count > 0 || CommandQueue.Count > 0) return;
            bool windowOpen = System.Windows.Forms.Application.OpenForms.Cast<Form>().Any(f => f != mainForm && f.Visible);
            if (quit || (inputEnded && !windowOpen)) loop.ExitThread();
        }

        static void Shutdown()
        {
            if (!output.AtLineStart) Console.WriteLine();
            foreach (IExtensionApplication app in started)
                try { app.Terminate(); } catch (System.Exception ex) { Say("; error: " + Inner(ex).Message); }
            AcApp.DocumentManager.CloseAll();
        }

        /// <summary>Runs a line, then the strings queued meanwhile, then later lines; a line arriving while a
        /// command runs (a dialog pumps messages) waits its turn.</summary>
        static void Submit(string line)
        {
            pending.Enqueue(line);
            if (busy) return;
            busy = true;
            try
            {
                string next;
                while (!quit && (next = CommandQueue.Dequeue() ?? (pending.Count > 0 ? pending.Dequeue() : null)) != null) Execute(next);
            }
            finally { busy = false; }
            if (quit && loop != null) CheckExit();
        }

        static void Execute(string line)
        {
            line = line.Trim();
            if (line == "") return;
            Say("Command: " + line);
            try
            {
                if (line.StartsWith("(")) { Say(Lisp.Print(EvalLisp(line))); return; }
                int sp = line.IndexOfAny(new[] { ' ', '\t' });
                string name = sp < 0 ? line : line.Substring(0, sp), rest = sp < 0 ? "" : line.Substring(sp + 1).Trim().Trim('"');
                switch (name.ToUpperInvariant())
                {
                    case "NETLOAD": NetLoad(rest); return;
                    case "OPEN": Open(rest); return;
                    case "QSAVE": SaveActive(); return;
                    case "CLOSE": AcApp.DocumentManager.MdiActiveDocument?.CloseAndDiscard(); return;
                    case "QUIT": case "EXIT": quit = true; return;
                }
                MethodInfo m = FindCommand(name);
                if (m == null) { Say("Unknown command \"" + name.ToUpperInvariant() + "\"."); return; }
                m.Invoke(m.IsStatic ? null : Instance(m.DeclaringType), null);
            }
            catch (System.Exception ex) { Say("; error: " + Inner(ex).Message); }
        }

        static MethodInfo FindCommand(string name)
        {
            if (commands.TryGetValue(name, out MethodInfo m)) return m;
            string bare = name.TrimStart('_', '.', '-', '+');
            return commands.TryGetValue(bare, out m) ? m : null;
        }

        static object EvalLisp(string text)
        {
            var call = Lisp.Parse(text) as List<object>;
            if (call == null || !(call[0] is Symbol fn)) throw new FormatException("bad function: " + text);
            if (fn.Name.Equals("load", StringComparison.OrdinalIgnoreCase)) return LoadLisp(call.Skip(1).FirstOrDefault() as string);
            if (!lispFunctions.TryGetValue(fn.Name, out MethodInfo m)) throw new InvalidOperationException("no function definition: " + fn.Name.ToUpperInvariant());
            object target = m.IsStatic ? null : Instance(m.DeclaringType);
            return m.Invoke(target, m.GetParameters().Length == 0 ? null : new object[] { Lisp.ToResultBuffer(call.Skip(1)) });
        }

        /// <summary>(load "file"): runs each line of the file that is a known command or lisp call.</summary>
        static object LoadLisp(string file)
        {
            string path = file == null ? null : DrawingFile.ResolvePath(file);
            if (path == null || !File.Exists(path)) throw new FileNotFoundException("LOAD failed: \"" + file + "\"");
            foreach (string raw in File.ReadAllLines(path))
            {
                string l = raw.Trim();
                bool known = l.StartsWith("(")
                    ? lispFunctions.Keys.Concat(new[] { "load" }).Any(k => l.StartsWith("(" + k + " ", StringComparison.OrdinalIgnoreCase) || l.Equals("(" + k + ")", StringComparison.OrdinalIgnoreCase))
                    : l != "" && (FindCommand(l.Split(' ')[0]) != null || l.Equals("CLOSE", StringComparison.OrdinalIgnoreCase));
                if (known) Execute(l);
            }
            Say("Loaded " + Path.GetFileName(path));
            return null;
        }

        static object Instance(Type t)
        {
            if (!instances.TryGetValue(t, out object o)) instances[t] = o = Activator.CreateInstance(t);
            return o;
        }

        static void Open(string path)
        {
            try { Say("Opened " + AcApp.DocumentManager.Open(path, false).Name); }
            catch (System.Exception ex) { Say("; error: cannot open " + path + ": " + Inner(ex).Message); }
        }

        static void SaveActive()
        {
            Document doc = AcApp.DocumentManager.MdiActiveDocument;
            if (doc == null) { Say("No drawing is open."); return; }
            doc.Database.SaveAs(doc.Name, DwgVersion.Current);
            Say("Saved " + doc.Name);
        }

        /// <summary>NETLOAD: loads an add-in, calls its start class's Initialize, registers its commands and lisp functions.</summary>
        static void NetLoad(string path)
        {
            try
            {
                Assembly asm = Assembly.LoadFrom(Path.GetFullPath(DrawingFile.ResolvePath(path)));
                Type[] types;
                try { types = asm.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
                var start = asm.GetCustomAttributes(typeof(ExtensionApplicationAttribute), false).Cast<ExtensionApplicationAttribute>().Select(a => a.Type).ToList();
                if (start.Count == 0) start = types.Where(t => typeof(IExtensionApplication).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract).ToList();
                foreach (Type t in start)
                {
                    var app = (IExtensionApplication)Activator.CreateInstance(t);
                    started.Add(app);
                    app.Initialize();
                }
                int n = 0;
                foreach (Type t in types)
                    foreach (MethodInfo m in t.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                    {
                        foreach (CommandMethodAttribute c in m.GetCustomAttributes(typeof(CommandMethodAttribute), false)) { commands[c.GlobalName] = m; n++; }
                        foreach (LispFunctionAttribute l in m.GetCustomAttributes(typeof(LispFunctionAttribute), false)) { lispFunctions[l.GlobalName] = m; n++; }
                    }
                Say("Loaded " + asm.GetName().Name + ": " + n + " commands and lisp functions.");
            }
            catch (System.Exception ex) { Say("; error: NETLOAD " + path + ": " + Inner(ex).Message); }
        }

        /// <summary>Writes a line, first ending an editor message that did not end its line.</summary>
        static void Say(string text) { if (!output.AtLineStart) Console.WriteLine(); Console.WriteLine(text); }

        static System.Exception Inner(System.Exception ex) => ex is TargetInvocationException && ex.InnerException != null ? Inner(ex.InnerException) : ex;
    }
}
