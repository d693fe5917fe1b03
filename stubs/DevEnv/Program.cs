// The start: does Visual Studio's part for the add-in in the stand-in (stubs/VisualStudio). Opens a
// solution, creates the add-in from its ProgId, connects it, and shows the main window; or, like
// devenv's /edit and /command, runs a job from the command line and exits.
//   DevEnv [solution.sln] [/addin CalsaFen.dll] [/edit FILE] [/goto LINE[,COL]] [/select FIRST-LAST]
//          [/design FILE] [/command "NAME [ARGS]"]... [/saveall] [/exit]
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

        var sln = args.FirstOrDefault(a => a.EndsWith(".sln", StringComparison.OrdinalIgnoreCase));
        if (sln != null) dte.SolutionX.Open(sln);
        string Resolve(string f) => File.Exists(f) || sln == null ? f : Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sln)), f);

        var addIn = Connect(dte, Arg("/addin") ?? FindAddIn());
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
                try { dte.ExecuteCommand(name, parts.Length > 1 ? parts[1] : ""); }
                catch (Exception ex) { Console.Error.WriteLine("command " + name + ": " + ex); }
            }
        if (Flag("/saveall")) dte.RunBuiltIn("File.SaveAll");

        dte.MainForm.FormClosed += (s, e) => Disconnect(addIn);
        if (Flag("/exit"))
        {
            Report(dte);
            Disconnect(addIn);
            return 0;
        }
        dte.MainForm.Shown += (s, e) => { foreach (var w in dte.WindowList.Where(w => w.Doc != null || w.Caption == "Solution Explorer")) w.Visible = true; };
        Application.Run(dte.MainForm);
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
        ((IDTExtensibility2)instance).OnConnection(dte.Face, ext_ConnectMode.ext_cm_AfterStartup, Host.Wrap<AddIn>(addIn), ref custom);
        addIn.Connected = true;
        return addIn;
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
