// Stand-in for the outside library "Toolbox" (message box, progress bar, tree check helper,
// combo box commit watcher, log window, icons, activation). Written from the add-in's callers
// only: the members they call, plus the log's open window (read by tests).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace Toolbox
{
    /// <summary>Activation and small UI helpers shared by the add-in.</summary>
    public static class Commons1
    {
        /// <summary>True when no window may be shown (background or console runs).</summary>
        public static bool suppressedUI;

        /// <summary>The stand-in makes no key and gates nothing.</summary>
        public static void Activate(string key)
        {
        }

        /// <summary>
        /// Folder picker. Starts in <paramref name="initialFolder"/> when it exists; returns the chosen
        /// folder, or "" when the user cancels.
        /// </summary>
        public static string OokiiBrowseFolder(string initialFolder, string description = "", string title = "",
                                               bool showNewFolderButton = false)
        {
            if (suppressedUI) return "";
            using (var dialog = new Ookii.Dialogs.VistaFolderBrowserDialog())
            {
                if (!string.IsNullOrEmpty(initialFolder) && System.IO.Directory.Exists(initialFolder))
                    dialog.SelectedPath = initialFolder;
                dialog.Description = string.IsNullOrEmpty(description) ? (title ?? "") : description;
                dialog.ShowNewFolderButton = showNewFolderButton;
                return dialog.ShowDialog(null) == DialogResult.OK ? dialog.SelectedPath ?? "" : "";
            }
        }
    }

    /// <summary>Second activation entry of the library.</summary>
    public static class Commons2
    {
        /// <summary>Gates nothing.</summary>
        public static void Activate(string key)
        {
        }
    }

    /// <summary>
    /// Message boxes and one shared progress window. While locked, messages are collected and shown
    /// together on the matching <see cref="Release"/>.
    /// </summary>
    public static class MessageBoxX
    {
        /// <summary>Caption of the message boxes.</summary>
        public static string Title = "";

        /// <summary>The progress window started by <see cref="StartProgressionBarX"/>; Nothing when closed.</summary>
        public static ProgressionBarX mProgBar;

        private static int _lockDepth;
        private static readonly List<string> _pending = new List<string>();
        private static bool _pendingError;

        /// <summary>
        /// Starts collecting messages instead of showing them. Calls nest; the outermost Release shows
        /// them.
        /// </summary>
        public static void Lock(bool discardMessages = false)
        {
            if (_lockDepth == 0)
            {
                _pending.Clear();
                _pendingError = false;
            }
            _lockDepth++;
        }

        /// <summary>Ends one Lock; the outermost one shows the collected messages in one box.</summary>
        public static void Release(IWin32Window owner = null)
        {
            if (_lockDepth == 0) return;
            _lockDepth--;
            if (_lockDepth > 0) return;
            var text = string.Join(Environment.NewLine, _pending);
            bool error = _pendingError;
            _pending.Clear();
            _pendingError = false;
            if (text.Length > 0) ShowNow(text, error);
        }

        /// <summary>
        /// Shows a message with OK. <paramref name="isError"/> picks the error icon. A message given
        /// while locked is collected and OK is returned.
        /// </summary>
        public static DialogResult Show(string message, bool isError = false, bool yesNo = false, bool withCancel = false)
        {
            if (_lockDepth > 0)
            {
                _pending.Add(message ?? "");
                _pendingError |= isError;
                return DialogResult.OK;
            }
            return ShowNow(message ?? "", isError);
        }

        private static DialogResult ShowNow(string message, bool isError)
        {
            if (Commons1.suppressedUI)
            {
                Console.Error.WriteLine((string.IsNullOrEmpty(Title) ? "" : Title + ": ") + message);
                return DialogResult.OK;
            }
            return MessageBox.Show(message, Title ?? "", MessageBoxButtons.OK, isError ? MessageBoxIcon.Error : MessageBoxIcon.Information);
        }

        /// <summary>
        /// Opens the shared progress window for <paramref name="maximum"/> steps (closing any earlier
        /// one), centred on the owner (or the screen).
        /// </summary>
        public static void StartProgressionBarX(string title, string description = "", int maximum = 100,
                                                int left = -1, int top = -1, Form owner = null)
        {
            CloseProgressBar();
            var bar = new ProgressionBarX(owner);
            bar.Title = title ?? "";
            bar.ProgressDescription = description ?? "";
            bar.Maximum = maximum;
            mProgBar = bar;
            if (!Commons1.suppressedUI) bar.Show();
        }

        /// <summary>Moves the shared progress window on by <paramref name="steps"/>; a description replaces the text.</summary>
        public static void NextStepForward(int steps = 1, string description = null)
        {
            var bar = mProgBar;
            if (bar == null) return;
            if (description != null) bar.ProgressDescription = description;
            bar.Step(steps);
        }

        /// <summary>Closes the shared progress window.</summary>
        public static void CloseProgressBar()
        {
            var bar = mProgBar;
            mProgBar = null;
            bar?.Dispose();
        }
    }

    /// <summary>
    /// A progress window with a description, a bar and a Cancel button. The window is made when it
    /// is first shown or asked for, so nothing is drawn while the UI is suppressed.
    /// </summary>
    public class ProgressionBarX : IDisposable
    {
        private readonly Form _owner;
        private Form _form;
        private Label _label;
        private ProgressBar _bar;
        private Button _cancel;
        private bool _disposed;
        private bool _closingByCode;
        private string _title = "";
        private string _description = "";
        private int _maximum = 100;
        private int _value;
        private bool _disableCancel;

        public ProgressionBarX(Form owner)
        {
            _owner = owner;
        }

        /// <summary>The window itself, for callers that show or place it.</summary>
        public Form DisplayForm
        {
            get
            {
                if (_form == null && !_disposed) MakeForm();
                return _form;
            }
        }

        private void MakeForm()
        {
            _form = new Form
            {
                FormBorderStyle = FormBorderStyle.FixedDialog,
                MinimizeBox = false,
                MaximizeBox = false,
                ShowInTaskbar = false,
                ClientSize = new Size(420, 96),
                StartPosition = _owner != null ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen,
                Text = _title
            };
            _label = new Label { AutoEllipsis = true, Location = new Point(12, 10), Size = new Size(396, 18), Text = _description };
            _bar = new ProgressBar { Location = new Point(12, 32), Size = new Size(396, 20), Minimum = 0, Maximum = 100 };
            _cancel = new Button { Text = "Cancel", Location = new Point(333, 62), Size = new Size(75, 25) };
            _cancel.Click += (s, e) => Cancel();
            _form.Controls.Add(_label);
            _form.Controls.Add(_bar);
            _form.Controls.Add(_cancel);
            _form.CancelButton = _cancel;
            _form.FormClosing += (s, e) =>
            {
                if (_closingByCode || e.CloseReason != CloseReason.UserClosing) return;
                // Closing the window by hand counts as Cancel; it stays open until the work ends.
                e.Cancel = true;
                Cancel();
            };
            UpdateForm();
        }

        private void UpdateForm()
        {
            if (_form == null) return;
            _form.Text = _title;
            _label.Text = CancelClicked ? "Cancelling ..." : _description;
            _bar.Value = (int)Math.Round(100.0 * _value / _maximum);
            _cancel.Visible = !_disableCancel;
            _cancel.Enabled = !_disableCancel;
        }

        public string Title
        {
            get => _title;
            set { _title = value ?? ""; UpdateForm(); }
        }

        public string ProgressDescription
        {
            get => _description;
            set { _description = value ?? ""; UpdateForm(); Pump(); }
        }

        /// <summary>Number of steps for a full bar (100 by default, so values are percents).</summary>
        public int Maximum
        {
            get => _maximum;
            set { _maximum = Math.Max(1, value); ProgressValue = _value; }
        }

        public int ProgressValue
        {
            get => _value;
            set { _value = Math.Max(0, Math.Min(_maximum, value)); UpdateForm(); }
        }

        public bool CancelClicked { get; private set; }

        /// <summary>Hides the Cancel button; the window can then not be cancelled.</summary>
        public bool DisableCancel
        {
            get => _disableCancel;
            set { _disableCancel = value; UpdateForm(); }
        }

        private void Cancel()
        {
            if (_disableCancel) return;
            CancelClicked = true;
            UpdateForm();
        }

        public void Show()
        {
            if (_disposed || Toolbox.Commons1.suppressedUI) return;
            var form = DisplayForm;
            if (form.Visible) return;
            if (_owner != null && !_owner.IsDisposed && _owner.Visible)
            {
                try { form.Show(_owner); }
                catch (Exception) { form.Show(); }
            }
            else
            {
                if (form.StartPosition == FormStartPosition.CenterParent) form.StartPosition = FormStartPosition.CenterScreen;
                form.Show();
            }
            Pump();
        }

        /// <summary>Shows <paramref name="description"/> and sets the bar to <paramref name="percent"/> (0-100).</summary>
        public void Running(string description, double percent)
        {
            if (_disposed) return;
            _description = description ?? "";
            ProgressValue = (int)Math.Round(Math.Max(0, Math.Min(100, percent)) / 100.0 * _maximum);
            Show();
            Pump();
        }

        /// <summary>Moves the bar on by <paramref name="steps"/> of <see cref="Maximum"/>.</summary>
        public void Step(int steps = 1)
        {
            if (_disposed) return;
            ProgressValue = _value + steps;
            Show();
            Pump();
        }

        private void Pump()
        {
            // The work runs on the window's thread: let it paint and take the Cancel click.
            if (!_disposed && _form != null && _form.Visible) Application.DoEvents();
        }

        public void Dispose()
        {
            if (_disposed) return;
            _disposed = true;
            _closingByCode = true;
            if (_form != null)
            {
                try
                {
                    if (_form.Visible) _form.Close();
                    _form.Dispose();
                }
                catch (Exception) { }
            }
            if (ReferenceEquals(MessageBoxX.mProgBar, this)) MessageBoxX.mProgBar = null;
        }
    }

    /// <summary>
    /// Makes a check box tree act as one: checking or unchecking a node does the same to all nodes
    /// below it.
    /// </summary>
    public class Treeview_Check
    {
        private readonly TreeView _tree;
        private bool _busy;

        public Treeview_Check(TreeView tree)
        {
            _tree = tree ?? throw new ArgumentNullException(nameof(tree));
            _tree.AfterCheck += OnAfterCheck;
        }

        private void OnAfterCheck(object sender, TreeViewEventArgs e)
        {
            if (_busy || e.Node == null) return;
            _busy = true;
            try { SetChildren(e.Node, e.Node.Checked); }
            finally { _busy = false; }
        }

        private static void SetChildren(TreeNode node, bool value)
        {
            foreach (TreeNode child in node.Nodes)
            {
                if (child.Checked != value) child.Checked = value;
                SetChildren(child, value);
            }
        }

        /// <summary>Every checked node of the tree, depth first, parents before children.</summary>
        public static List<TreeNode> AllSelectedNodes(TreeView tree)
        {
            var result = new List<TreeNode>();
            if (tree != null) Collect(tree.Nodes, result);
            return result;
        }

        private static void Collect(TreeNodeCollection nodes, List<TreeNode> result)
        {
            foreach (TreeNode node in nodes)
            {
                if (node.Checked) result.Add(node);
                Collect(node.Nodes, result);
            }
        }
    }

    public delegate void ComboBoxFilterChangedEventHandler();

    /// <summary>
    /// Watches a ComboBox and raises <see cref="Changed"/> when its text is committed: Enter,
    /// leaving the box with changed text, picking an item, or setting <see cref="Text"/>.
    /// </summary>
    public class ComboBox_Filter
    {
        private readonly ComboBox _combo;
        private string _committed;

        public event ComboBoxFilterChangedEventHandler Changed;

        public ComboBox_Filter(ComboBox combo, bool filterItems = false)
        {
            _combo = combo ?? throw new ArgumentNullException(nameof(combo));
            _committed = _combo.Text;
            _combo.KeyDown += OnKeyDown;
            _combo.Leave += (s, e) => { if (_combo.Text != _committed) Commit(); };
            _combo.SelectionChangeCommitted += (s, e) =>
            {
                // Text still holds the old value during this event; read the picked item.
                if (_combo.SelectedItem != null) _combo.Text = _combo.GetItemText(_combo.SelectedItem);
                Commit();
            };
        }

        /// <summary>The committed text. Setting it commits at once.</summary>
        public string Text
        {
            get => _combo.Text;
            set { _combo.Text = value ?? ""; Commit(); }
        }

        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Return)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                Commit();
            }
        }

        private void Commit()
        {
            _committed = _combo.Text;
            Changed?.Invoke();
        }
    }

    /// <summary>One entry of a <see cref="LogTexts"/>: a name, a status and lines of content.</summary>
    public class LogText
    {
        public const string SectionBreak = "----------------------------------------";

        internal LogText(LogTexts owner, string name, string status)
        {
            Owner = owner;
            Name = name ?? "";
            _status = status ?? "";
        }

        public LogTexts Owner { get; }
        public string Name { get; }
        public List<string> Contents { get; } = new List<string>();

        private string _status;
        public string Status
        {
            get => _status;
            set { _status = value ?? ""; Owner?.NotifyChanged(); }
        }

        public void AddContent(string text, bool highlight = false)
        {
            Contents.Add(text ?? "");
            Owner?.NotifyChanged();
        }

        public void AddSectionBreak()
        {
            Contents.Add(SectionBreak);
            Owner?.NotifyChanged();
        }

        public override string ToString()
        {
            var sb = new StringBuilder();
            sb.Append(Name);
            if (Status.Length > 0) sb.Append(" [").Append(Status).Append(']');
            sb.AppendLine();
            foreach (var line in Contents) sb.Append("    ").AppendLine(line);
            return sb.ToString();
        }
    }

    /// <summary>A log made of named entries, shown in a log window.</summary>
    public class LogTexts
    {
        private LogWindow _window;

        public LogTexts(string title = "", string description = "")
        {
            Title = title ?? "";
            Description = description ?? "";
        }

        public string Title { get; set; }
        public string Description { get; set; }
        public List<LogText> Items { get; } = new List<LogText>();

        /// <summary>Adds a new entry and returns it.</summary>
        public LogText Add(string name, string status = "", bool highlight = false)
        {
            var item = new LogText(this, name, status);
            Items.Add(item);
            NotifyChanged();
            return item;
        }

        internal void NotifyChanged()
        {
            var w = _window;
            if (w != null && !w.IsDisposed && w.Visible) w.RefreshList();
        }

        /// <summary>Shows the log window (reusing an open one), not modal.</summary>
        public void Show(string caption = "", bool modal = false)
        {
            if (_window == null || _window.IsDisposed) _window = new LogWindow(this);
            _window.Text = caption;
            _window.RefreshList();
            if (!_window.Visible) _window.Show();
            _window.BringToFront();
            _window.Activate();
        }

        /// <summary>The open log window, or Nothing.</summary>
        public Form Window => _window != null && !_window.IsDisposed ? _window : null;

        public override string ToString()
        {
            var sb = new StringBuilder();
            if (Title.Length > 0) sb.AppendLine(Title);
            if (Description.Length > 0) sb.AppendLine(Description);
            foreach (var item in Items) sb.Append(item.ToString());
            return sb.ToString();
        }

        private sealed class LogWindow : Form
        {
            private readonly LogTexts _log;
            private readonly Label _header;
            private readonly ListView _list;
            private readonly TextBox _content;

            public LogWindow(LogTexts log)
            {
                _log = log;
                ClientSize = new Size(640, 480);
                StartPosition = FormStartPosition.CenterScreen;
                ShowInTaskbar = true;
                _header = new Label { Dock = DockStyle.Top, Height = 22, TextAlign = ContentAlignment.MiddleLeft };
                _list = new ListView
                {
                    Dock = DockStyle.Top, Height = 180, View = View.Details, FullRowSelect = true,
                    HideSelection = false, MultiSelect = false
                };
                _list.Columns.Add("Item", 380);
                _list.Columns.Add("Status", 220);
                _content = new TextBox
                {
                    Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both,
                    WordWrap = false, Font = new Font(FontFamily.GenericMonospace, 9f)
                };
                var close = new Button { Text = "Close", Dock = DockStyle.Bottom, Height = 28 };
                close.Click += (s, e) => Close();
                Controls.Add(_content);
                Controls.Add(_list);
                Controls.Add(_header);
                Controls.Add(close);
                _list.SelectedIndexChanged += (s, e) => ShowContent();
            }

            public void RefreshList()
            {
                _header.Text = _log.Description;
                int selected = _list.SelectedIndices.Count > 0 ? _list.SelectedIndices[0] : -1;
                _list.BeginUpdate();
                _list.Items.Clear();
                foreach (var item in _log.Items)
                {
                    _list.Items.Add(new ListViewItem(new[] { item.Name, item.Status }));
                }
                _list.EndUpdate();
                if (selected >= 0 && selected < _list.Items.Count) _list.Items[selected].Selected = true;
                ShowContent();
            }

            private void ShowContent()
            {
                int index = _list.SelectedIndices.Count > 0 ? _list.SelectedIndices[0] : -1;
                var text = index >= 0 && index < _log.Items.Count ? _log.Items[index].ToString() : _log.ToString();
                _content.Text = text.Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
            }
        }
    }

    /// <summary>Named images of the library; the stand-in gives blank placeholders.</summary>
    public static class Icons
    {
        public enum IconName
        {
            Batch
        }

        private static readonly Dictionary<IconName, Image> _cache = new Dictionary<IconName, Image>();

        /// <summary>A blank (transparent) 16x16 image standing for the named icon.</summary>
        public static Image GetIcon(IconName name)
        {
            lock (_cache)
            {
                if (!_cache.TryGetValue(name, out var image))
                {
                    var bmp = new Bitmap(16, 16, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                    using (var g = Graphics.FromImage(bmp)) g.Clear(Color.Transparent);
                    _cache[name] = image = bmp;
                }
                return (Image)image.Clone();
            }
        }
    }
}
