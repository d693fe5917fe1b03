// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace VisualStudio
{
    /// <summary>
    /// For runs without a person: answers every modal form (Mono's MessageBox is one too) as a person
    /// would. Prints its caption and text to standard output, then clicks the button named by the next
    /// answer given, or else its AcceptButton, or else its CancelButton, or else closes it. The same
    /// dialog coming back a third time in a row gets its CancelButton, as a person would end a loop.
    /// An answer naming a radio button or check box of the dialog picks that choice before the default button;
    /// "|" splits an answer into several steps (see AnswerOne).
    /// </summary>
    public static class DialogAnswerer
    {
        static readonly Queue<string> answers = new Queue<string>();
        static readonly HashSet<Form> answered = new HashSet<Form>();
        static readonly HashSet<Form> busy = new HashSet<Form>(); // dialogs whose steps are being done
        static Queue<string> handed; // the steps left, while a tool strip button clicked by a step opens its dialog
        static Timer timer;
        static string lastPrompt;
        static int repeats;

        /// <summary>Starts answering on the calling (UI) thread; each answer is used by one dialog, in order.</summary>
        public static void Start(IEnumerable<string> buttonTexts)
        {
            foreach (var a in buttonTexts) answers.Enqueue(a);
            if (timer != null) return;
            timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) => AnswerOne();
            timer.Start();
        }

        static void AnswerOne()
        {
            var form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            answered.RemoveWhere(f => f.IsDisposed || !f.Visible);
            if (form == null || busy.Contains(form)) return;
            if (!answered.Add(form))
            {
                Console.WriteLine("dialog \"" + form.Text + "\" stayed open: closed");
                form.Close();
                return;
            }
            var buttons = All(form).OfType<Button>().Where(b => b.Visible && b.Enabled).ToList();
            var prompt = DialogText(form);
            Console.WriteLine(prompt);
            var pages = All(form).OfType<TreeView>().Where(t => t.Visible && !t.CheckBoxes).ToList(); // e.g. the pages of an options dialog
            if (pages.Count > 0) Console.WriteLine("tree " + string.Join(" | ", Nodes(form).Where(n => pages.Contains(n.TreeView)).Select(n => n.FullPath)));
            repeats = prompt == lastPrompt ? repeats + 1 : 0;
            lastPrompt = prompt;
            var steps = handed ?? new Queue<string>(answers.Count > 0 ? answers.Dequeue().Split('|') : new string[0]);
            handed = null;
            Button wanted = null;
            // Mono fires no timer again while its tick runs: whatever a step or the answer opens (a button's dialog, a folder browser
            // opened by selecting a page) is answered by a timer of its own.
            busy.Add(form);
            using (var inner = new Timer { Interval = 100 })
            try
            {
            inner.Tick += (s, e) => AnswerOne();
            inner.Start();
            // An answer naming a choice (radio button or check box; its text may go on, e.g. "Current file (A.vb)")
            // clicks it, then the default button. An answer may hold several steps split by "|", done in order:
            // "LABEL=TEXT" types TEXT in the text (or combo) box beside that label, an item of a combo box selects it,
            // an item of a check-box list view toggles its check and selects it (e.g. for Move up), an item of a checked list box toggles its check, a tree node (e.g. an options page, by its text or path) selects it (and toggles its check in a check-box tree),
            // a button named before the last step is clicked at once (its own dialogs take the next answers), an enabled tool strip
            // button too, whose dialog takes the next steps; a label on another tab page selects that page; a button is also named by its name, a shown menu's item like a tool strip button;
            // a row of another list is selected when nothing else matches; "?" prints the dialog's texts again; a step that matches nothing prints "not found".
            while (steps.Count > 0 && form.Visible && form.DialogResult == DialogResult.None)
            {
                var step = steps.Dequeue();
                int eq = step.IndexOf('=');
                var label = eq <= 0 ? null : All(form).Where(l => (l is Label || l is RadioButton) && Plain(l.Text).TrimEnd(':').Equals(Plain(step.Substring(0, eq)), StringComparison.OrdinalIgnoreCase))
                    .FirstOrDefault(l => l.Visible || Tab(l) is TabPage tab && tab.Parent.Visible);
                if (label != null && !label.Visible && Tab(label) is TabPage page)
                {
                    ((TabControl)page.Parent).SelectedTab = page;
                    Console.WriteLine("tab \"" + page.Text + "\"");
                }
                // The text box (or up-down or combo box) beside the label (or radio button) in its TableLayoutPanel's row, or else right of the label, or else
                // the visible text box under it (anywhere under a radio button); beside the label first (pages of a dialog overlap).
                bool IsBox(Control c) => (c is TextBoxBase || c is UpDownBase || c is ComboBox) && c.Visible;
                TableLayoutPanelCellPosition Cell(Control c) => ((TableLayoutPanel)c.Parent).GetPositionFromControl(c);
                Control Box(Control within) => (within is TableLayoutPanel ? within.Controls.Cast<Control>()
                    .Where(c => IsBox(c) && Cell(c).Row == Cell(label).Row && Cell(c).Column > Cell(label).Column).OrderBy(c => Cell(c).Column).FirstOrDefault() : null)
                    ?? All(within).Where(IsBox).Where(t => Math.Abs(t.Top - label.Top) < 10 && t.Left > label.Left).OrderBy(t => t is ComboBox).ThenBy(t => t.Left).FirstOrDefault()
                    ?? All(within).Where(c => IsBox(c) && !(c is ComboBox)).Where(t => At(t).Y > label.Top && (Math.Abs(At(t).X - label.Left) < 20 || label is RadioButton)).OrderBy(t => At(t).Y).FirstOrDefault();
                System.Drawing.Point At(Control c) => label.Parent.PointToClient(c.Parent.PointToScreen(c.Location)); // where a box in a nested control stands beside the label
                var box = label == null ? null : Box(label.Parent) ?? Box(form);
                var combo = All(form).OfType<ComboBox>().FirstOrDefault(c => c.Visible && c.Enabled && c.Items.Cast<object>().Any(i => Plain(i.ToString()).Equals(Plain(step), StringComparison.OrdinalIgnoreCase)));
                var choice = All(form).OfType<ButtonBase>().Where(b => !(b is Button) && b.Visible && b.Enabled)
                    .FirstOrDefault(b => Plain(b.Text).StartsWith(Plain(step), StringComparison.OrdinalIgnoreCase));
                var item = All(form).OfType<ListView>().Where(l => l.CheckBoxes).SelectMany(l => l.Items.Cast<ListViewItem>())
                    .FirstOrDefault(i => Plain(i.Text).StartsWith(Plain(step), StringComparison.OrdinalIgnoreCase));
                var listed = All(form).OfType<CheckedListBox>().FirstOrDefault(l => l.Visible && l.Enabled && l.Items.Cast<object>().Any(i => Plain(l.GetItemText(i)).StartsWith(Plain(step), StringComparison.OrdinalIgnoreCase)));
                if (step == "?") Console.WriteLine(DialogText(form));
                else if (box != null)
                {
                    box.Text = step.Substring(eq + 1);
                    // As on leaving the box: an up-down box checks the text typed against its bounds.
                    if (box is UpDownBase) typeof(UpDownBase).GetMethod("ValidateEditText", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(box, null);
                    Console.WriteLine("typed \"" + box.Text + "\"");
                }
                else if (combo != null)
                {
                    combo.SelectedIndex = combo.Items.Cast<object>().ToList().FindIndex(i => Plain(i.ToString()).Equals(Plain(step), StringComparison.OrdinalIgnoreCase));
                    Console.WriteLine("choice \"" + combo.Text + "\"");
                }
                else if (choice != null && !(item != null && Plain(item.Text).Equals(Plain(step), StringComparison.OrdinalIgnoreCase))) // a row of that very text first (e.g. "File")
                {
                    Console.WriteLine("choice \"" + Plain(choice.Text) + "\"");
                    if (choice is RadioButton radio) radio.Checked = true; else ((CheckBox)choice).Checked = !((CheckBox)choice).Checked;
                }
                else if (item != null)
                {
                    item.Checked = !item.Checked;
                    item.Selected = true;
                    Console.WriteLine("choice \"" + Plain(item.Text) + "\"");
                }
                else if (listed != null)
                {
                    int at = listed.Items.Cast<object>().ToList().FindIndex(i => Plain(listed.GetItemText(i)).StartsWith(Plain(step), StringComparison.OrdinalIgnoreCase));
                    listed.SetItemChecked(at, !listed.GetItemChecked(at));
                    Console.WriteLine("choice \"" + Plain(listed.GetItemText(listed.Items[at])) + "\"");
                }
                else if (((steps.Count > 0 ? All(form).OfType<Button>().FirstOrDefault(b => b.Visible && b.Enabled && (Plain(b.Text).Equals(Plain(step), StringComparison.OrdinalIgnoreCase) || b.Name == step)) : null)
                    ?? (object)All(form).OfType<ToolStrip>().Where(t => t.Visible).Concat(Menus()).SelectMany(t => t.Items.Cast<ToolStripItem>())
                        .FirstOrDefault(b => b.Enabled && (Plain(b.Text).Equals(Plain(step), StringComparison.OrdinalIgnoreCase) || Plain(b.ToolTipText).Equals(Plain(step), StringComparison.OrdinalIgnoreCase)))) is object now)
                {
                    Console.WriteLine("click \"" + (now is Button shownButton ? (Plain(shownButton.Text) != "" ? Plain(shownButton.Text) : shownButton.Name) : Plain(((ToolStripItem)now).Text)) + "\"");
                    if (now is Button b) b.PerformClick();
                    else { handed = steps; ((ToolStripItem)now).PerformClick(); handed = null; }
                    if (Nodes(form).FirstOrDefault(t => t.IsSelected && !t.TreeView.CheckBoxes) is TreeNode shown) Console.WriteLine("page \"" + shown.Text + "\""); // a button may open another page
                }
                else if (Nodes(form).FirstOrDefault(t => Plain(t.Text).Equals(Plain(step), StringComparison.OrdinalIgnoreCase) || t.FullPath.Equals(step, StringComparison.OrdinalIgnoreCase)) is TreeNode node)
                {
                    if (node.TreeView.CheckBoxes) node.Checked = !node.Checked;
                    node.TreeView.SelectedNode = node;
                    Console.WriteLine((node.TreeView.CheckBoxes ? "choice \"" : "page \"") + node.Text + "\"");
                }
                else if (buttons.FirstOrDefault(b => Plain(b.Text).Equals(Plain(step), StringComparison.OrdinalIgnoreCase)) is Button named) wanted = named;
                else if (All(form).OfType<ListView>().Where(l => l.Visible).SelectMany(l => l.Items.Cast<ListViewItem>())
                    .FirstOrDefault(i => Plain(i.Text).StartsWith(Plain(step), StringComparison.OrdinalIgnoreCase)) is ListViewItem row)
                {
                    row.ListView.SelectedItems.Clear();
                    row.Selected = true;
                    Console.WriteLine("choice \"" + Plain(row.Text) + "\"");
                }
                else Console.WriteLine("not found \"" + step + "\"");
            }
            var button = (IButtonControl)wanted
                ?? (repeats >= 2 ? form.CancelButton ?? form.AcceptButton : form.AcceptButton ?? form.CancelButton);
            if (!form.Visible || form.DialogResult != DialogResult.None) return; // a step closed it
            Console.WriteLine("answer " + (button != null ? "\"" + Plain(((Control)button).Text) + "\"" : "close"));
            if (button != null) button.PerformClick();
            else form.Close();
            }
            finally { busy.Remove(form); }
        }

        static string DialogText(Form form) => "dialog \"" + form.Text + "\": " + string.Join(" | ", Texts(form));

        /// <summary>The menus shown, e.g. a context menu a button opened (no child of the dialog): Mono's ToolStripManager keeps every tool strip.</summary>
        static IEnumerable<ToolStrip> Menus() => ((List<WeakReference>)typeof(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null))
            .Select(w => w.Target).OfType<ToolStripDropDown>().Where(d => d.Visible).ToList();

        static TabPage Tab(Control c) => c == null || c is TabPage ? (TabPage)c : Tab(c.Parent);

        static IEnumerable<TreeNode> Nodes(Control form)
        {
            IEnumerable<TreeNode> Of(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(t => new[] { t }.Concat(Of(t.Nodes)));
            return All(form).OfType<TreeView>().Where(t => t.Visible).SelectMany(t => Of(t.Nodes));
        }

        static string Plain(string text) => (text ?? "").Replace("&", "").Trim();

        static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        /// <summary>What the form says: the texts of its labels and text boxes, or the message a message box paints.</summary>
        static IEnumerable<string> Texts(Form form)
        {
            var texts = All(form).Where(c => c.Visible && (c is Label || c is TextBoxBase) && !string.IsNullOrWhiteSpace(c.Text))
                .Select(c => c.Text.Trim().Replace("\r", "").Replace("\n", " / ")).ToList();
            if (texts.Count == 0)
                for (var t = form.GetType(); t != typeof(Form) && t != null; t = t.BaseType)
                    texts.AddRange(t.GetFields(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly)
                        .Where(f => f.FieldType == typeof(string)).Select(f => (string)f.GetValue(form)).Where(s => !string.IsNullOrWhiteSpace(s)));
            return texts;
        }
    }
}
