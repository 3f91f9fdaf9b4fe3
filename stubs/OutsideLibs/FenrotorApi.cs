// Stand-in for the outside library "FENROTOR_API" (AppMsgWatcher: a dialog watcher). Written from
// the add-in's callers only. It watches the process's own WinForms windows (no native hooks):
// while connected, a window whose title matches one of the watched titles is answered (its
// accept button, else it is closed).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace FENROTOR_API
{
    public class AppMsgWatcher
    {
        private readonly object _sync = new object();
        private System.Threading.Timer _timer;
        private readonly HashSet<Form> _answered = new HashSet<Form>();

        /// <summary>Milliseconds between two looks at the open windows.</summary>
        private const int IntervalMs = 200;

        public bool IsConnected { get; private set; }
        public string[] WatchedTitles { get; private set; } = new string[0];

        /// <summary>
        /// Starts watching for windows titled like one of <paramref name="dialogTitles"/> (case does not
        /// matter; a title matches when it contains the watched text). Such a window has its accept
        /// button pressed, or is closed.
        /// </summary>
        public void ConnectToCADApp(string waitInfo, string[] dialogTitles, string[] buttonTexts = null,
                                    object cadApplication = null, string tempFolder = "",
                                    Action<string> onHandled = null)
        {
            StopControl();
            lock (_sync)
            {
                WatchedTitles = (dialogTitles ?? new string[0]).Where(t => !string.IsNullOrEmpty(t)).ToArray();
                _answered.Clear();
                IsConnected = true;
                _timer = new System.Threading.Timer(_ => Look(), null, 0, IntervalMs);
            }
        }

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
                    form.BeginInvoke(new Action(() => Answer(form)));
                }
                catch (Exception) { }
            }
        }

        private void Answer(Form form)
        {
            if (form.IsDisposed || !form.Visible) return;
            if (form.AcceptButton != null) form.AcceptButton.PerformClick();
            else form.Close();
        }
    }
}
