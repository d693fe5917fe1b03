// The start: does Visual Studio's part for the add-in in the stand-in (stubs/VisualStudio). Opens a
// solution, creates the add-in from its ProgId, connects it, and shows the main window; or, like
// devenv's /edit and /command, runs a job from the command line and exits.
//   DevEnv [solution.sln] [/addin CalsaFen.dll] [/edit FILE] [/goto LINE[,COL]] [/select FIRST-LAST]
//          [/design FILE] [/item PATH] [/command "NAME [ARGS]"]... [/activate N] [/report] [/saveall] [/answer BUTTON]... [/screenshot FILE.png] [/tree] [/exit]
// /exit also prints what the add-in's tool windows show (tree nodes, list rows) before disconnecting.
// /report prints the active document, caret and selection at that step (as /exit does at the end).
// With /exit or /answer, every modal dialog is answered without a person (see VisualStudio.DialogAnswerer).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using EnvDTE;
using Extensibility;
using VisualStudio;

static class Program
{
    const string ProgId = "TalsaLin";

    [STAThread]
    static int Main(string[] args)
    {
        Application.EnableVisualStyles();
        // Windows Explorer's stand-in (stubs/Explorer, copied beside the start) is found on PATH, as Explorer is on Windows.
        Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory + Path.PathSeparator + Environment.GetEnvironmentVariable("PATH"));
        // The Windows SDK of Visual Studio 2008 (DTE.Version 9.0), as its setup registers it: ildasm's stand-in (stubs/Ildasm) in WindowsSdk/bin.
        try { Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SDKs\Windows\v6.0A", "InstallationFolder", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WindowsSdk")); }
        catch (Exception e) { Console.Error.WriteLine("Windows SDK not registered: " + e.Message); }
        var dte = new DteX(string.Join(" ", args));
        string Arg(string name) { int i = Array.FindIndex(args, a => a.Equals(name, StringComparison.OrdinalIgnoreCase)); return i >= 0 && i + 1 < args.Length ? args[i + 1] : null; }
        bool Flag(string name) => args.Any(a => a.Equals(name, StringComparison.OrdinalIgnoreCase));

        if (Flag("/exit") || Flag("/answer"))
            DialogAnswerer.Start(args.Select((a, i) => i > 0 && args[i - 1].Equals("/answer", StringComparison.OrdinalIgnoreCase) ? a : null).Where(a => a != null));
        var sln = args.FirstOrDefault(a => a.EndsWith(".sln", StringComparison.OrdinalIgnoreCase));
        if (sln != null) dte.SolutionX.Open(sln);
        string Resolve(string f) => File.Exists(f) || sln == null ? f : Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sln)), f);

        var addIn = Connect(dte, Arg("/addin") ?? FindAddIn());
        if (Flag("/exit")) ReportAddIn(dte);
        if (Arg("/design") is string form) dte.OpenIn(Resolve(form), Constants.vsViewKindDesigner);
        if (Arg("/edit") is string file)
        {
            dte.OpenIn(Resolve(file), Constants.vsViewKindCode);
            var sel = dte.DocumentList.Last().Text.Sel;
            if (Arg("/goto") is string at)
            {
                var p = at.Split(',');
                sel.MoveToLineAndOffset(int.Parse(p[0]), p.Length > 1 ? int.Parse(p[1]) : 1);
            }
            if (Arg("/select") is string lines)
            {
                var p = lines.Split('-');
                if (lines.Contains(",")) // L,C-L,C: from a character to another
                {
                    var a = p[0].Split(','); var b = p[p.Length - 1].Split(',');
                    sel.MoveToLineAndOffset(int.Parse(a[0]), int.Parse(a[1]));
                    sel.MoveToLineAndOffset(int.Parse(b[0]), int.Parse(b[1]), true);
                }
                else
                {
                sel.MoveToLineAndOffset(int.Parse(p[0]), 1);
                sel.MoveToLineAndOffset(int.Parse(p[p.Length - 1]), 1, true);
                sel.EndOfLine(true);
                }
            }
        }
        if (Arg("/item") is string itemPath) SelectInExplorer(dte, itemPath);
        for (int i = 0; i < args.Length - 1; i++)
            if (args[i].Equals("/click", StringComparison.OrdinalIgnoreCase)) { Click(dte, args[i + 1]); Idle(); }
            else if (args[i].Equals("/type", StringComparison.OrdinalIgnoreCase)) { Type(dte, args[i + 1]); Idle(); }
            else if (args[i].Equals("/pick", StringComparison.OrdinalIgnoreCase)) { Pick(dte, args[i + 1]); Idle(); }
            else if (args[i].Equals("/activate", StringComparison.OrdinalIgnoreCase)) Activate(dte, int.Parse(args[i + 1]));
            else if (args[i].Equals("/report", StringComparison.OrdinalIgnoreCase)) Report(dte);
            else if (args[i].Equals("/command", StringComparison.OrdinalIgnoreCase))
            {
                var parts = args[i + 1].Split(new[] { ' ' }, 2);
                var name = dte.CommandsX.Find(parts[0]) != null ? parts[0] : ProgId + "." + parts[0];
                try { dte.ExecuteCommand(name, parts.Length > 1 ? parts[1] : ""); Console.WriteLine("command " + name + " done"); }
                catch (Exception ex) { Console.Error.WriteLine("command " + name + ": " + ex); }
                // As a person would, the next step waits for a build the command started.
                while (dte.SolutionX.SolutionBuildX.BuildState == vsBuildState.vsBuildStateInProgress) { Application.DoEvents(); System.Threading.Thread.Sleep(50); }
            }
        if (Flag("/saveall")) dte.RunBuiltIn("File.SaveAll");

        dte.MainForm.FormClosed += (s, e) => Disconnect(addIn);
        if (Arg("/screenshot") is string shot)
        {
            dte.MainForm.Show();
            Application.DoEvents();
            using (var bitmap = new System.Drawing.Bitmap(dte.MainForm.Width, dte.MainForm.Height))
            {
                Draw(dte.MainForm, bitmap, System.Drawing.Point.Empty);
                bitmap.Save(shot, System.Drawing.Imaging.ImageFormat.Png);
            }
        }
        if (Flag("/exit"))
        {
            Report(dte);
            if (Flag("/tree")) ReportExplorer(dte.Explorer.Tree.Nodes, "");
            ReportToolWindows(dte);
            ReportDesigners(dte);
            Disconnect(addIn);
            ReportAddIn(dte);
            return 0;
        }
        dte.MainForm.Shown += (s, e) => { foreach (var w in dte.WindowList.Where(w => w.Doc != null || w.Caption == "Solution Explorer")) w.Visible = true; };
        Application.Run(dte.MainForm);
        ReportAddIn(dte);
        return 0;
    }

    /// <summary>The add-in's build beside the start, found by walking up to the repository.</summary>
    static string FindAddIn()
    {
        for (var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory); dir != null; dir = dir.Parent)
        {
            var path = Path.Combine(dir.FullName, "CalsaFen", "src", "bin", "Debug", "CalsaFen.dll");
            if (File.Exists(path)) return path;
        }
        return "CalsaFen/src/bin/Debug/CalsaFen.dll";
    }

    /// <summary>Creates the add-in from its ProgId as Visual Studio would and connects it after start-up.</summary>
    static AddInX Connect(DteX dte, string path)
    {
        if (!File.Exists(path))
        {
            Console.Error.WriteLine("CalsaFen.dll is missing (" + path + "): running without the add-in.");
            return null;
        }
        // The VB runtime finds a ProgId among the assemblies beside the program, so the add-in's build is put there.
        var home = AppDomain.CurrentDomain.BaseDirectory;
        foreach (var file in Directory.GetFiles(Path.GetDirectoryName(Path.GetFullPath(path)), "*.dll"))
        {
            var copy = Path.Combine(home, Path.GetFileName(file));
            if (!File.Exists(copy) || file == Path.GetFullPath(path) && File.GetLastWriteTimeUtc(file) != File.GetLastWriteTimeUtc(copy))
            {
                File.WriteAllBytes(copy, File.ReadAllBytes(file)); // Mono's File.Copy can spin for ever in its native copy
                File.SetLastWriteTimeUtc(copy, File.GetLastWriteTimeUtc(file));
            }
        }
        var instance = Microsoft.VisualBasic.Interaction.CreateObject(ProgId);
        var addIn = new AddInX(dte, ProgId, instance);
        dte.AddInsX.Items.Add(addIn);
        Array custom = new object[0];
        addIn.Connected = true; // as in Visual Studio, already while OnConnection runs
        ((IDTExtensibility2)instance).OnConnection(dte.Face, ext_ConnectMode.ext_cm_AfterStartup, Host.Wrap<AddIn>(addIn), ref custom);
        return addIn;
    }

    /// <summary>Mono's DrawToBitmap paints one control without its children, so they are painted over it.</summary>
    static void Draw(Control c, System.Drawing.Bitmap bitmap, System.Drawing.Point at)
    {
        // Each control is painted at the origin of a bitmap of its own (a tool strip paints its items there).
        using (var own = new System.Drawing.Bitmap(Math.Max(1, c.Width), Math.Max(1, c.Height)))
        using (var g = System.Drawing.Graphics.FromImage(bitmap))
        {
            c.DrawToBitmap(own, new System.Drawing.Rectangle(System.Drawing.Point.Empty, c.Size));
            g.DrawImage(own, at);
        }
        var client = c is Form f ? f.PointToScreen(System.Drawing.Point.Empty) - (System.Drawing.Size)f.Location : System.Drawing.Point.Empty;
        foreach (var child in c.Controls.Cast<Control>().Where(x => x.Visible).Reverse())
            Draw(child, bitmap, new System.Drawing.Point(at.X + client.X + child.Left, at.Y + client.Y + child.Top));
    }

    /// <summary>What the add-in has on the main window: its named commands, its tool bars, and its menus.</summary>
    static void ReportAddIn(DteX dte)
    {
        Console.WriteLine("commands " + dte.CommandsX.Items.Count(c => c.AddIn != null) + ", their buttons " + dte.Bars.All.Sum(b => b.Items.Count(c => c.Command?.AddIn != null)));
        foreach (var bar in dte.Bars.All.Where(b => !b.BuiltIn && b.Popup == null))
            Console.WriteLine("bar \"" + bar.Name + "\" " + (bar.Visible ? "shown" : "hidden") + ", " + bar.Items.Count + " controls"
                + (bar.Items.Any(c => !c.Visible) ? " (hidden: " + string.Join(", ", bar.Items.Where(c => !c.Visible).Select(c => c.Caption)) + ")" : ""));
        foreach (var item in dte.MainForm.MenuBar.Items.OfType<ToolStripMenuItem>())
            foreach (var sub in item.DropDownItems.OfType<ToolStripMenuItem>())
                Console.WriteLine("menu " + item.Text.Replace("&", "") + " > " + sub.Text.Replace("&", "") + ", " + sub.DropDownItems.Count + " items");
    }

    /// <summary>What the add-in's tool windows show: the nodes of their trees, the rows of their lists (indented by level).</summary>
    static void ReportToolWindows(DteX dte)
    {
        IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
        void Nodes(TreeNodeCollection nodes, string indent)
        {
            foreach (TreeNode n in nodes) { Console.WriteLine(indent + n.Text); Nodes(n.Nodes, indent + "  "); }
        }
        foreach (var w in dte.WindowList.Where(w => w.WType == vsWindowType.vsWindowTypeToolWindow && w.Doc == null && w.Caption != "Solution Explorer" && w.Caption != "Toolbox").ToList())
        {
            Console.WriteLine("toolwindow \"" + w.Caption + "\"");
            foreach (var c in All(w.Form))
                if (c is Label label && label.Text != "" && Shown(label, w.Form)) Console.WriteLine("  label \"" + label.Text.Replace("\r", "").Replace("\n", " / ") + "\"");
                else if (c is TextBox box && !box.Multiline && Shown(box, w.Form)) Console.WriteLine("  textbox \"" + box.Text + "\"" + (box.ReadOnly ? " (read-only)" : ""));
                else if (c is TreeView tree) Nodes(tree.Nodes, "  ");
                else if (c is ListView list)
                {
                    Console.WriteLine("  columns " + string.Join(" | ", list.Columns.Cast<ColumnHeader>().Select(h => h.Text)));
                    foreach (ListViewItem i in list.Items)
                        Console.WriteLine("  " + new string(' ', 2 * i.IndentCount) + string.Join(" | ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(x => x.Text)));
                }
        }
    }

    /// <summary>A control not hidden by itself or by a parent below top (the windows of job mode are never shown).</summary>
    static bool Shown(Control c, Control top)
    {
        var own = typeof(Control).GetField("is_visible", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
        for (; c != null && c != top; c = c.Parent) if (own != null && !(bool)own.GetValue(c)) return false;
        return true;
    }

    /// <summary>Each open designer: its components' Name, Text and TabIndex, and the properties changed since it was loaded.</summary>
    static void ReportDesigners(DteX dte)
    {
        foreach (var w in dte.WindowList.Where(w => w.Designer != null).ToList())
        {
            Console.WriteLine("designer \"" + w.Caption + "\"");
            foreach (var line in w.Designer.Describe()) Console.WriteLine("  " + line);
        }
    }

    static void Disconnect(AddInX addIn)
    {
        if (addIn == null || !addIn.Connected) return;
        Array custom = new object[0];
        var ext = (IDTExtensibility2)addIn.Instance;
        ext.OnBeginShutdown(ref custom);
        ext.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
        addIn.Connected = false;
    }

    /// <summary>"CAPTION|ROW|BUTTON": in the add-in's tool window CAPTION, selects the list row (or tree node) whose text starts with ROW
    /// (none when empty) and clicks the tool bar button whose text or tool tip starts with BUTTON, as a person would; prints the open solution after.</summary>
    /// <summary>/activate N: double-clicks the Nth node (from 1, depth first) of the trees in the add-in's tool windows, as a person would.</summary>
    static void Activate(DteX dte, int n)
    {
        IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
        IEnumerable<TreeNode> Nodes(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(x => new[] { x }.Concat(Nodes(x.Nodes)));
        var node = dte.WindowList.Where(w => w.WType == vsWindowType.vsWindowTypeToolWindow && w.Doc == null && w.Form != null && w.Caption != "Solution Explorer" && w.Caption != "Toolbox")
            .SelectMany(w => All(w.Form)).OfType<TreeView>().SelectMany(t => Nodes(t.Nodes)).Skip(n - 1).FirstOrDefault();
        if (node == null) { Console.Error.WriteLine("activate: no node " + n); return; }
        var tree = node.TreeView;
        tree.FindForm().Show();
        node.EnsureVisible();
        tree.SelectedNode = node; // the first click of the two selects the node
        Application.DoEvents();
        Cursor.Position = tree.PointToScreen(new System.Drawing.Point(node.Bounds.X + 2, node.Bounds.Y + node.Bounds.Height / 2));
        Console.WriteLine("activate \"" + node.Text + "\"");
        typeof(Control).GetMethod("OnDoubleClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(tree, new object[] { EventArgs.Empty });
        Application.DoEvents();
    }

    /// <summary>The application goes idle after a person's step (Mono's DoEvents never raises Application.Idle).</summary>
    static void Idle() => typeof(Form).Assembly.GetType("System.Windows.Forms.XplatUI")?.GetMethod("RaiseIdle", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static)?.Invoke(null, new object[] { EventArgs.Empty });

    /// <summary>/pick "NAME,NAME": selects these components of the open designer, as clicks on the form would.</summary>
    static void Pick(DteX dte, string names)
    {
        var host = dte.WindowList.LastOrDefault(w => w.Designer != null)?.Designer.DesignerHost;
        var picked = names.Split(',').Select(n => host?.Container.Components[n.Trim()]).Where(c => c != null).ToList();
        ((System.ComponentModel.Design.ISelectionService)host?.GetService(typeof(System.ComponentModel.Design.ISelectionService)))?.SetSelectedComponents(picked, System.ComponentModel.Design.SelectionTypes.Replace);
        Console.WriteLine("pick " + string.Join(",", picked.Select(c => c.Site.Name)));
    }

    /// <summary>/type "WINDOW|OLD|NEW": in the add-in's tool window WINDOW, enters the (first shown) text box holding OLD, types NEW over it
    /// and leaves the box, as a person would.</summary>
    static void Type(DteX dte, string step)
    {
        IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
        var p = step.Split('|');
        var window = dte.WindowList.FirstOrDefault(w => w.Caption == p[0] && w.Form != null);
        var box = window == null ? null : All(window.Form).OfType<TextBox>().FirstOrDefault(b => b.Text == p[1] && Shown(b, window.Form));
        if (box == null) { Console.Error.WriteLine("type: no text box \"" + p[1] + "\""); return; }
        void Raise(string name) => typeof(Control).GetMethod(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(box, new object[] { EventArgs.Empty });
        Raise("OnEnter");
        box.Text = p[2];
        // Mono's property grid sets the value when Enter is pressed in its box (or on a click elsewhere), not on leaving it.
        for (var c = box.Parent; c != null; c = c.Parent) if (c is PropertyGrid) typeof(Control).GetMethod("ProcessDialogKey", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(box, new object[] { Keys.Enter });
        Raise("OnLeave");
        Application.DoEvents();
        Console.WriteLine("type \"" + p[1] + "\" -> \"" + p[2] + "\"");
    }

    static void Click(DteX dte, string step)
    {
        IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
        bool Starts(string text, string start) => (text ?? "").Replace("&", "").TrimStart().StartsWith(start.TrimStart(), StringComparison.OrdinalIgnoreCase);
        var p = step.Split('|');
        var window = p[0] == dte.MainForm.Text ? dte.MainForm : dte.WindowList.FirstOrDefault(w => w.Caption == p[0] && w.Form != null)?.Form; // the main window's tool bars too
        if (window == null) { Console.Error.WriteLine("click: no tool window \"" + p[0] + "\""); return; }
        var controls = All(window).ToList();
        Idle(); // a person clicks in a window gone idle: its buttons follow their commands' status
        if (p.Length > 2 && p[1] != "")
        {
            var list = controls.OfType<ListView>().FirstOrDefault(l => l.Items.Cast<ListViewItem>().Any(i => Starts(i.Text, p[1])));
            IEnumerable<TreeNode> Nodes(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(x => new[] { x }.Concat(Nodes(x.Nodes)));
            var node = controls.OfType<TreeView>().SelectMany(t => Nodes(t.Nodes)).FirstOrDefault(n => Starts(n.Text, p[1]));
            if (list != null)
            {
                list.Focus();
                foreach (ListViewItem i in list.Items) i.Selected = false;
                var row = list.Items.Cast<ListViewItem>().First(i => Starts(i.Text, p[1]));
                row.Selected = true; row.Focused = true;
            }
            else if (node != null)
            {
                // As a click on the node: a tree selecting on its own mouse down (the add-in's multiple selection) gets one.
                window.Show();
                node.EnsureVisible();
                node.TreeView.SelectedNode = node;
                var at = node.Bounds.Location + new System.Drawing.Size(2, node.Bounds.Height / 2);
                typeof(Control).GetMethod("OnMouseDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(node.TreeView, new object[] { new MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0) });
            }
            else { Console.Error.WriteLine("click: no row " + p[1]); return; }
            Application.DoEvents();
            Idle(); // the window's buttons follow the row selected
        }
        var name = p[p.Length - 1];
        var button = controls.OfType<ToolStrip>().SelectMany(t => t.Items.Cast<ToolStripItem>()).FirstOrDefault(b => Starts(b.Text, name) || Starts(b.ToolTipText, name));
        // A button of the window itself (not on its tool bar) is clicked the same way.
        if (button == null && controls.OfType<Button>().FirstOrDefault(b => b.Visible && (Starts(b.Text, name) || b.Text == "" && Starts(b.Name, name))) is Button plain)
        {
            Console.WriteLine("click \"" + (plain.Text == "" ? plain.Name : plain.Text.Replace("&", "")) + "\"" + (plain.Enabled ? "" : " (disabled): not clicked"));
            if (plain.Enabled) plain.PerformClick();
            Application.DoEvents();
            return;
        }
        var flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
        var host = controls.OfType<ListView>().FirstOrDefault(l => l.SelectedItems.Count > 0) ?? (Control)controls.OfType<TreeView>().FirstOrDefault(t => t.SelectedNode != null) ?? controls.OfType<ListView>().FirstOrDefault();
        if (button == null && name == "Ctrl+C" && host != null) // the key pressed in the list or tree, and what the clipboard then holds
        {
            typeof(Control).GetMethod("OnKeyDown", flags).Invoke(host, new object[] { new KeyEventArgs(Keys.Control | Keys.C) });
            Console.WriteLine("clipboard \"" + Clipboard.GetText().Replace("\r", "").Replace("\n", " / ").Replace("\t", " | ") + "\"");
            return;
        }
        // A column header of a list, clicked as a person would.
        if (button == null && controls.OfType<ListView>().SelectMany(l => l.Columns.Cast<ColumnHeader>()).FirstOrDefault(h => h.Text != "" && Starts(h.Text, name)) is ColumnHeader header)
        {
            Console.WriteLine("click column \"" + header.Text + "\"");
            typeof(ListView).GetMethod("OnColumnClick", flags).Invoke(header.ListView, new object[] { new ColumnClickEventArgs(header.Index) });
            Application.DoEvents();
            return;
        }
        // Else an item of the context menu that a right click on the row (or the list) opens.
        if (button == null && host != null)
        {
            var at = host is ListView l2 && l2.SelectedItems.Count > 0 ? l2.SelectedItems[0].Bounds.Location : host is TreeView t2 && t2.SelectedNode != null ? t2.SelectedNode.Bounds.Location : System.Drawing.Point.Empty;
            typeof(Control).GetMethod("OnMouseUp", flags).Invoke(host, new object[] { new MouseEventArgs(MouseButtons.Right, 1, at.X + 2, at.Y + 2, 0) });
            Application.DoEvents();
            var strips = (System.Collections.Generic.List<WeakReference>)typeof(ToolStripManager).GetField("toolstrips", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null);
            var menu = strips.Select(w => w.Target).OfType<ContextMenuStrip>().FirstOrDefault(m => m.Visible);
            button = menu?.Items.Cast<ToolStripItem>().FirstOrDefault(b => Starts(b.Text, name));
            menu?.Close();
        }
        if (button == null) { Console.Error.WriteLine("click: no button " + name); return; }
        Console.WriteLine("click \"" + (button.ToolTipText ?? button.Text) + "\"" + (button.Enabled ? "" : " (disabled): not clicked"));
        bool Checked() => button is ToolStripButton b1 ? b1.Checked : button is ToolStripMenuItem m1 && m1.Checked;
        var was = Checked();
        if (button.Enabled) button.PerformClick(); // Mono's PerformClick clicks a disabled item too
        Application.DoEvents();
        if (Checked() != was) Console.WriteLine(was ? "unchecked" : "checked");
        Console.WriteLine("solution " + dte.SolutionX.FullName);
    }

    /// <summary>Selects in Solution Explorer the node at PATH ("VbSample", "VbSample/Customer.vb"; the solution when empty), as a click does.</summary>
    static void SelectInExplorer(DteX dte, string path)
    {
        var node = dte.Explorer.Tree.Nodes[0];
        foreach (var name in path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries))
            node = node.Nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == name) ?? throw new ArgumentException("No item " + path + " in Solution Explorer");
        node.EnsureVisible();
        dte.Explorer.Tree.SelectedNode = node;
    }

    /// <summary>Solution Explorer's tree: "-" expanded, "+" collapsed, ">" the selected node.</summary>
    static void ReportExplorer(TreeNodeCollection nodes, string indent)
    {
        foreach (TreeNode n in nodes)
        {
            Console.WriteLine("tree " + indent + (n.Nodes.Count == 0 ? " " : n.IsExpanded ? "-" : "+") + (n.IsSelected ? ">" : " ") + n.Text);
            ReportExplorer(n.Nodes, indent + "  ");
        }
    }

    /// <summary>What a job left: the caret and selection of the active document.</summary>
    static void Report(DteX dte)
    {
        var doc = dte.Active?.Doc ?? dte.DocumentList.LastOrDefault();
        if (doc == null) return;
        var s = doc.Text.Sel;
        var b = doc.Text.Buffer;
        string At(int o) => b.LineOf(o) + "," + (o - b.LineStart(b.LineOf(o)) + 1);
        Console.WriteLine("document " + doc.FullName);
        Console.WriteLine("caret " + At(s.Active.Offset));
        Console.WriteLine("selection " + At(Math.Min(s.Anchor.Offset, s.Active.Offset)) + "-" + At(Math.Max(s.Anchor.Offset, s.Active.Offset)));
    }
}
