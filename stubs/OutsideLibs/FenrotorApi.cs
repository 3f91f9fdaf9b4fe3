// Stand-in for the outside library "FENROTOR_API" (AppMsgWatcher: a dialog watcher). Written from
// the add-in's callers only. It watches the process's own WinForms windows (no native hooks):
// while connected, a window whose title matches one of the watched titles is answered (its
// button with a given text, else its accept button, else it is closed).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace FENROTOR_API
{
    public class AppMsgWatcher : IDisposable
    {
        private readonly object _sync = new object();
        private System.Threading.Timer _timer;
        private readonly HashSet<Form> _answered = new HashSet<Form>();
        private int _handled;

        /// <summary>Milliseconds between two looks at the open windows.</summary>
        public int IntervalMs { get; set; } = 200;

        public bool IsConnected { get; private set; }
        public string WaitInfo { get; private set; } = "";
        public string[] WatchedTitles { get; private set; } = new string[0];
        public string[] ButtonTexts { get; private set; } = new string[0];
        public object CadApplication { get; private set; }
        public string TempFolder { get; private set; } = "";

        /// <summary>Number of watched windows answered since the last connect.</summary>
        public int DialogsHandled => Volatile.Read(ref _handled);

        /// <summary>"Connected (watching: ...)" or "Stopped".</summary>
        public string State => IsConnected
            ? "Connected (watching: " + string.Join(", ", WatchedTitles) + "; handled " + DialogsHandled + ")"
            : "Stopped";

        public override string ToString() => State;

        /// <summary>
        /// Starts watching for windows titled like one of <paramref name="dialogTitles"/> (case does not
        /// matter; a title matches when it contains the watched text). <paramref name="buttonTexts"/>
        /// names the button to press in such a window; without one the accept button is pressed or the
        /// window is closed. <paramref name="onHandled"/> is told each answered title.
        /// </summary>
        public void ConnectToCADApp(string waitInfo, string[] dialogTitles, string[] buttonTexts = null,
                                    object cadApplication = null, string tempFolder = "",
                                    Action<string> onHandled = null)
        {
            StopControl();
            lock (_sync)
            {
                WaitInfo = waitInfo ?? "";
                WatchedTitles = (dialogTitles ?? new string[0]).Where(t => !string.IsNullOrEmpty(t)).ToArray();
                ButtonTexts = (buttonTexts ?? new string[0]).Where(t => !string.IsNullOrEmpty(t)).ToArray();
                CadApplication = cadApplication;
                TempFolder = tempFolder ?? "";
                _onHandled = onHandled;
                _answered.Clear();
                Volatile.Write(ref _handled, 0);
                IsConnected = true;
                _timer = new System.Threading.Timer(_ => Look(), null, 0, Math.Max(20, IntervalMs));
            }
        }

        private Action<string> _onHandled;

        /// <summary>Stops watching. Calling it again does nothing.</summary>
        public void StopControl()
        {
            System.Threading.Timer timer;
            lock (_sync)
            {
                timer = _timer;
                _timer = null;
                IsConnected = false;
            }
            timer?.Dispose();
        }

        public void Dispose() => StopControl();

        private void Look()
        {
            string[] titles;
            lock (_sync)
            {
                if (!IsConnected || WatchedTitles.Length == 0) return;
                titles = WatchedTitles;
            }
            Form[] forms;
            try { forms = Application.OpenForms.Cast<Form>().ToArray(); }
            catch (Exception) { return; } // the list changed while it was read: look again next time
            foreach (var form in forms)
            {
                try
                {
                    if (form.IsDisposed || !form.IsHandleCreated) continue;
                    string text = form.Text ?? "";
                    if (!titles.Any(t => text.IndexOf(t, StringComparison.OrdinalIgnoreCase) >= 0)) continue;
                    lock (_sync)
                    {
                        if (!IsConnected || !_answered.Add(form)) continue;
                    }
                    form.BeginInvoke(new Action(() => Answer(form, text)));
                }
                catch (Exception) { }
            }
        }

        private void Answer(Form form, string title)
        {
            if (form.IsDisposed || !form.Visible) return;
            Button button = null;
            foreach (var wanted in ButtonTexts)
            {
                button = FindButton(form.Controls, wanted);
                if (button != null) break;
            }
            if (button != null) button.PerformClick();
            else if (form.AcceptButton != null) form.AcceptButton.PerformClick();
            else form.Close();
            Interlocked.Increment(ref _handled);
            _onHandled?.Invoke(title);
        }

        private static Button FindButton(Control.ControlCollection controls, string text)
        {
            foreach (Control c in controls)
            {
                if (c is Button b && string.Equals(b.Text.Replace("&", ""), text.Replace("&", ""), StringComparison.OrdinalIgnoreCase))
                    return b;
                var inner = FindButton(c.Controls, text);
                if (inner != null) return inner;
            }
            return null;
        }
    }
}
