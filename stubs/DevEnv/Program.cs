// The start: does Visual Studio's part for the add-in in the stand-in (stubs/VisualStudio). Opens a
// solution, creates the add-in from its ProgId, connects it, and shows the main window; or, like
// devenv's /edit and /command, runs a job from the command line and exits.
//   DevEnv [solution.sln] [/addin CalsaFen.dll] [/edit FILE] [/goto LINE[,COL]] [/select FIRST-LAST]
//          [/design FILE] [/command "NAME [ARGS]"]... [/saveall] [/answer BUTTON]... [/screenshot FILE.png] [/exit]
// With /exit or /answer, every modal dialog is answered without a person (see VisualStudio.DialogAnswerer).
using System;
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
                sel.MoveToLineAndOffset(int.Parse(p[0]), 1);
                sel.MoveToLineAndOffset(int.Parse(p[p.Length - 1]), 1, true);
                sel.EndOfLine(true);
            }
        }
        for (int i = 0; i < args.Length - 1; i++)
            if (args[i].Equals("/command", StringComparison.OrdinalIgnoreCase))
            {
                var parts = args[i + 1].Split(new[] { ' ' }, 2);
                var name = dte.CommandsX.Find(parts[0]) != null ? parts[0] : ProgId + "." + parts[0];
                try { dte.ExecuteCommand(name, parts.Length > 1 ? parts[1] : ""); Console.WriteLine("command " + name + " done"); }
                catch (Exception ex) { Console.Error.WriteLine("command " + name + ": " + ex); }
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
            var path = Path.Combine(dir.FullName, "001_CalsaFen", "src", "bin", "Debug", "CalsaFen.dll");
            if (File.Exists(path)) return path;
        }
        return "001_CalsaFen/src/bin/Debug/CalsaFen.dll";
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
            if (!File.Exists(copy) || file == Path.GetFullPath(path) && File.GetLastWriteTimeUtc(file) != File.GetLastWriteTimeUtc(copy)) File.Copy(file, copy, true);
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
            Console.WriteLine("bar \"" + bar.Name + "\" " + (bar.Visible ? "shown" : "hidden") + ", " + bar.Items.Count + " controls");
        foreach (var item in dte.MainForm.MenuBar.Items.OfType<ToolStripMenuItem>())
            foreach (var sub in item.DropDownItems.OfType<ToolStripMenuItem>())
                Console.WriteLine("menu " + item.Text.Replace("&", "") + " > " + sub.Text.Replace("&", "") + ", " + sub.DropDownItems.Count + " items");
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
