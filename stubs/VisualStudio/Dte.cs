// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using EnvDTE;
using Microsoft.VisualStudio.CommandBars;
using Microsoft.VisualStudio.Shell.Interop;
using OperatingSystemDependencies.Interfaces;
using Window = EnvDTE.Window;
using StatusBar = EnvDTE.StatusBar;

namespace VisualStudio
{
    /// <summary>Visual Studio 2008 itself: the DTE object, its main window and its OLE service provider.</summary>
    [As(typeof(DTE), typeof(_DTE), typeof(IOleServiceProvider))]
    public sealed class DteX
    {
        /// <summary>
        /// Only these eight commands run by name in this stub, unlike Visual Studio, which has a
        /// great many built-in commands.
        /// </summary>
        public static readonly string[] BuiltInCommands = { "Build.BuildSolution", "Edit.Undo", "Edit.Cut", "Edit.Copy", "Edit.Paste", "File.SaveAll", "File.Exit", "Window.CloseAllDocuments" };

        public readonly DTE Face;
        public readonly MainFormX MainForm;
        readonly WindowX mainWindow;
        public readonly SolutionX SolutionX;
        public readonly List<DocumentX> DocumentList = new List<DocumentX>();
        public readonly List<WindowX> WindowList = new List<WindowX>();
        public readonly CommandsX CommandsX;
        public readonly CommandBarsX Bars;
        public readonly AddInsX AddInsX;
        public readonly UIHierarchyX Explorer;
        readonly ToolBoxX toolbox = new ToolBoxX();
        readonly UndoContextX undo = new UndoContextX();
        public readonly EventsX EventsX = new EventsX();
        readonly object shell = new ShellX(), uiShell = new UIShellX();
        readonly SolutionServiceX solutionService;
        WindowX active;
        public WindowX Active
        {
            get => active;
            set { if (value == active) return; var lost = active; active = value; if (value != null) { value.Before = lost; EventsX.Window.RaiseActivated(value, lost); } }
        }
        string clipboard = "";

        public DteX(string commandLine)
        {
            Face = Host.Wrap<DTE>(this);
            CommandLineArguments = commandLine;
            MainForm = new MainFormX(this);
            mainWindow = new WindowX(this, vsWindowType.vsWindowTypeMainWindow, EnvDTE.Constants.vsWindowKindMainWindow, MainForm.Text, null, MainForm);
            SolutionX = new SolutionX(this);
            solutionService = new SolutionServiceX(SolutionX);
            CommandsX = new CommandsX(this);
            Bars = new CommandBarsX(this);
            AddInsX = new AddInsX(this);
            Explorer = new UIHierarchyX(this);
            var menuBar = Bars.Make("MenuBar", MsoBarType.msoBarTypeMenuBar, MsoBarPosition.msoBarMenuBar, true, MainForm.MenuBar);
            foreach (var name in new[] { "File", "Edit", "View", "Project", "Build", "Tools", "Window", "Help" })
                menuBar.Add(MsoControlType.msoControlPopup, menuBar.Items.Count + 1).Caption = "&" + name;
            foreach (var name in new[] { "Standard", "Text Editor" })
                MainForm.AddToolStrip(Bars.Make(name, MsoBarType.msoBarTypeNormal, MsoBarPosition.msoBarTop, true, new ToolStrip()).Strip);
            foreach (var name in new[] { "Code Window", "Solution", "Project", "Item", "Folder" })
                Bars.Make(name, MsoBarType.msoBarTypePopup, MsoBarPosition.msoBarPopup, true, new ContextMenuStrip());
            ToolWindow("Solution Explorer", EnvDTE.Constants.vsWindowKindSolutionExplorer, Explorer.Tree, Explorer);
            Explorer.Tree.ContextMenuStrip = (ContextMenuStrip)Bars.All.First(b => b.Name == "Solution").Strip;
            ToolWindow("Toolbox", EnvDTE.Constants.vsWindowKindToolbox, toolbox.List, toolbox);
            // Tool bars follow the commands' status when the application goes idle (after the active window or a selection changed).
            Application.Idle += (s, e) => { foreach (var bar in Bars.All.Where(b => !b.IsMenu && b.Visible).ToList()) bar.Follow(); };
        }

        public string RegistryRoot => @"Software\Microsoft\VisualStudio\9.0";
        public string Version => "9.0";
        public string Edition => "Professional";
        public string FullName => Assembly.GetEntryAssembly()?.Location ?? "devenv.exe";
        /// <summary>
        /// A fixed locale in this stub, unlike Visual Studio, which gives the locale of the running
        /// IDE.
        /// </summary>
        public int LocaleID => 1033;
        public string CommandLineArguments { get; }
        public Window MainWindow => Host.Wrap<Window>(mainWindow);
        public Window ActiveWindow => Host.Wrap<Window>(Active ?? mainWindow);
        public Document ActiveDocument => Host.Wrap<Document>(Active?.Doc ?? DocumentList.LastOrDefault());
        public Documents Documents => Host.Wrap<Documents>(new DocumentsX(this));
        public Windows Windows => Host.Wrap<Windows>(new WindowsX(this, WindowList));
        public Solution Solution => Host.Wrap<Solution>(SolutionX);
        public Commands Commands => Host.Wrap<Commands>(CommandsX);
        public object CommandBars => Host.Wrap(Bars);
        public AddIns AddIns => Host.Wrap<AddIns>(AddInsX);
        public ItemOperations ItemOperations => Host.Wrap<ItemOperations>(new ItemOperationsX(this));
        public StatusBar StatusBar => Host.Wrap<StatusBar>(new StatusBarX(this));
        public UndoContext UndoContext => Host.Wrap<UndoContext>(undo);
        public Events Events => Host.Wrap<Events>(EventsX);
        public SelectedItems SelectedItems => Host.Wrap<SelectedItems>(new SelectedItemsX(this));
        public string StatusText { set => MainForm.Status.Text = value; }

        /// <summary>Tools/Options pages: the text editor's font and colours.</summary>
        public Properties Properties(string category, string page)
        {
            // Only the FontsAndColors, TextEditor page exists in this stub, and its values are
            // fixed; Visual Studio has many Tools/Options categories and pages, whose values
            // follow the user's settings.
            if (category != "FontsAndColors" || page != "TextEditor") throw new ArgumentException("No page " + category + ", " + page);
            return Host.Wrap<Properties>(new PropertiesX(new Dictionary<string, object>
            {
                ["FontFamily"] = "Courier New", ["FontSize"] = (short)10, ["FontCharacterSet"] = 1,
                ["FontsAndColorsItems"] = Host.Wrap(new FontsAndColorsItemsX()),
            }));
        }

        public void ExecuteCommand(string commandName, string commandArgs = "")
        {
            var c = CommandsX.Find(commandName) ?? throw new ArgumentException("Command \"" + commandName + "\" is not valid.");
            c.Execute(commandArgs == "" ? null : commandArgs);
        }

        /// <summary>The built-in commands the add-in runs by name.</summary>
        public void RunBuiltIn(string name)
        {
            var sel = (Active?.Doc ?? DocumentList.LastOrDefault())?.Text.Sel;
            switch (name)
            {
                case "Build.BuildSolution": SolutionX.SolutionBuildX.Build(); break;
                case "Edit.Undo": (Active?.Doc ?? DocumentList.LastOrDefault())?.Text.Buffer.Undo(); break;
                case "Edit.Copy": case "Edit.Cut":
                    if (sel == null || sel.IsEmpty) break;
                    clipboard = sel.Text;
                    try { Clipboard.SetText(clipboard); } catch (Exception) { }
                    if (name == "Edit.Cut") sel.Text = "";
                    break;
                case "Edit.Paste":
                    try { if (Clipboard.ContainsText()) clipboard = Clipboard.GetText(); } catch (Exception) { }
                    if (sel != null) sel.Text = clipboard;
                    break;
                case "File.SaveAll": foreach (var d in DocumentList) d.Save(); break;
                case "Window.CloseAllDocuments": foreach (var d in DocumentList.ToList()) d.Close(vsSaveChanges.vsSaveChangesPrompt); break;
                case "File.Exit": MainForm.Close(); break;
            }
        }

        /// <summary>Runs the command whose keyboard binding ("Scope::Ctrl+Shift+K") is the key pressed.</summary>
        public bool Shortcut(Keys keys)
        {
            var key = keys & Keys.KeyCode;
            var names = new Dictionary<Keys, string> { [Keys.Delete] = "Del", [Keys.Back] = "Bkspce", [Keys.Return] = "Enter", [Keys.Escape] = "Esc", [Keys.Left] = "Left Arrow", [Keys.Right] = "Right Arrow", [Keys.Up] = "Up Arrow", [Keys.Down] = "Down Arrow", [Keys.Insert] = "Ins", [Keys.PageUp] = "PgUp", [Keys.PageDown] = "PgDn" };
            var pressed = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { names.TryGetValue(key, out var n) ? n : key >= Keys.D0 && key <= Keys.D9 ? ((char)('0' + (key - Keys.D0))).ToString() : key.ToString() };
            if (keys.HasFlag(Keys.Control)) pressed.Add("Ctrl");
            if (keys.HasFlag(Keys.Shift)) pressed.Add("Shift");
            if (keys.HasFlag(Keys.Alt)) pressed.Add("Alt");
            // Only the keys after "::" are compared, so a binding matches in any scope, and a
            // binding holding a comma (a two-key chord) never matches, unlike Visual Studio, which
            // honours scopes and chords.
            var command = CommandsX.Items.FirstOrDefault(c => (c.Bindings as object[] ?? new[] { c.Bindings }).OfType<string>()
                .Any(b => !b.Contains(",") && new HashSet<string>(b.Substring(b.IndexOf("::", StringComparison.Ordinal) + 2).Split('+'), StringComparer.OrdinalIgnoreCase).SetEquals(pressed)));
            if (command == null || !command.IsAvailable) return false;
            command.Execute();
            return true;
        }

        /// <summary>The OLE IServiceProvider of Visual Studio: the shell, the UI shell and the solution, asked for by service or interface GUID.</summary>
        public int QueryService(ref Guid guidService, ref Guid riid, ref object service)
        {
            var g = guidService;
            bool Is(Type sid, Type iid) => g == sid.GUID || g == iid.GUID;
            // Only the shell, the UI shell and the solution are served in this stub; any other
            // service gives null and a failing result, unlike Visual Studio, which offers many
            // more services.
            service = Is(typeof(SVsShell), typeof(IVsShell)) ? shell : Is(typeof(SVsUIShell), typeof(IVsUIShell2)) ? uiShell : Is(typeof(SVsSolution), typeof(IVsSolution)) ? solutionService : null;
            service = Host.Wrap(service);
            return service == null ? unchecked((int)0x80004002) : 0;
        }

        public DocumentX Open(string path, ProjectItemX item)
        {
            path = Path.GetFullPath(path);
            var doc = DocumentList.FirstOrDefault(d => d.FullName == path);
            if (doc == null) DocumentList.Add(doc = new DocumentX(this, path, item ?? SolutionX.AllProjects.SelectMany(p => p.Items.All()).FirstOrDefault(i => i.Path == path)));
            return doc;
        }

        /// <summary>Opens a file in a code window, or in the forms designer when the designer view (or a form's primary view) is asked for.</summary>
        public Window OpenIn(string path, string viewKind, ProjectItemX item = null)
        {
            var doc = Open(path, item);
            WindowX w;
            if (viewKind == EnvDTE.Constants.vsViewKindDesigner || viewKind == EnvDTE.Constants.vsViewKindPrimary && doc.Item != null && doc.Item.Props.TryGetValue("SubType", out var sub) && (string)sub == "Form")
            {
                w = doc.WindowList.FirstOrDefault(x => x.WType == vsWindowType.vsWindowTypeDesigner);
                if (w == null)
                {
                    w = new WindowX(this, vsWindowType.vsWindowTypeDesigner, "{" + typeof(System.ComponentModel.Design.IDesignerHost).GUID + "}", doc.Name + " [Design]", doc) { Designer = new DesignerX(doc) };
                    var view = (Control)w.Designer.Surface.View;
                    view.Dock = DockStyle.Fill;
                    w.Form.Controls.Add(view);
                }
            }
            else w = CodeWindow(doc);
            w.Activate();
            return Host.Wrap<Window>(w);
        }

        public WindowX CodeWindow(DocumentX doc)
        {
            var w = doc.WindowList.FirstOrDefault(x => x.WType == vsWindowType.vsWindowTypeCodeWindow);
            if (w != null) return w;
            w = new WindowX(this, vsWindowType.vsWindowTypeCodeWindow, "{" + Guid.Empty + "}", doc.Name, doc);
            w.ShowText();
            w.Editor.ContextMenuStrip = Bars.All.First(b => b.Name == "Code Window").Strip as ContextMenuStrip;
            return w;
        }

        public WindowX ToolWindow(string caption, string kind, Control control, object obj = null)
        {
            var w = new WindowX(this, vsWindowType.vsWindowTypeToolWindow, kind, caption, null) { Obj = obj ?? control };
            if (control != null) { control.Dock = DockStyle.Fill; w.Form.Controls.Add(control); }
            return w;
        }
    }

    /// <summary>The main window: menu bar, tool bars and status bar.</summary>
    public sealed class MainFormX : Form
    {
        public readonly MenuStrip MenuBar = new MenuStrip();
        public readonly ToolStripStatusLabel Status = new ToolStripStatusLabel("Ready");
        // One row per tool bar (Mono's ToolStripPanel lays several bars over one another).
        readonly Panel bars = new Panel { Dock = DockStyle.Top, Height = 0 };

        public MainFormX(DteX dte)
        {
            Text = "Microsoft Visual Studio";
            StartPosition = FormStartPosition.Manual;
            Bounds = new Rectangle(0, 0, 1020, 115);
            var strip = new StatusStrip();
            strip.Items.Add(Status);
            Controls.Add(bars);
            Controls.Add(MenuBar);
            Controls.Add(strip);
            MainMenuStrip = MenuBar;
            // The window is as high as its bars: tool bars shown or hidden make it grow or shrink.
            bars.Layout += (s, e) => bars.Height = bars.Controls.Cast<Control>().Where(c => c.Visible).Sum(c => c.Height);
            bars.SizeChanged += (s, e) => ClientSize = new Size(ClientSize.Width, MenuBar.Height + bars.Height + strip.Height);
        }

        public void AddToolStrip(ToolStrip strip)
        {
            strip.Dock = DockStyle.Top;
            bars.Controls.Add(strip);
            strip.BringToFront();
        }
    }

    [As(typeof(Documents))]
    public sealed class DocumentsX
    {
        readonly DteX dte;
        public DocumentsX(DteX dte) { this.dte = dte; }
        public int Count => dte.DocumentList.Count;
        public Document Item(object index) => Host.Wrap<Document>(index is int i ? dte.DocumentList[i - 1] : dte.DocumentList.First(d => d.Name == (string)index || d.FullName == (string)index));
        public IEnumerator GetEnumerator() => dte.DocumentList.ToList().GetEnumerator();
    }

    [As(typeof(ItemOperations))]
    public sealed class ItemOperationsX
    {
        readonly DteX dte;
        public ItemOperationsX(DteX dte) { this.dte = dte; }
        public vsPromptResult PromptToSave =>
            !dte.DocumentList.Any(d => !d.Saved) || MessageBox.Show("Save changes?", "Microsoft Visual Studio", MessageBoxButtons.YesNoCancel) is var r && r == DialogResult.No ? vsPromptResult.vsPromptResultNo
            : r == DialogResult.Cancel ? vsPromptResult.vsPromptResultCancelled : SaveAll();
        vsPromptResult SaveAll() { dte.RunBuiltIn("File.SaveAll"); return vsPromptResult.vsPromptResultYes; }
        public Window OpenFile(string fileName, string viewKind = EnvDTE.Constants.vsViewKindPrimary) => dte.OpenIn(fileName, viewKind);
    }

    [As(typeof(StatusBar))]
    public sealed class StatusBarX
    {
        readonly DteX dte;
        public StatusBarX(DteX dte) { this.dte = dte; }
        public string Text { get => dte.MainForm.Status.Text; set => dte.MainForm.Status.Text = value; }
        /// <summary>
        /// Writes the progress as status text ("label n/total") and clears it when done, unlike
        /// Visual Studio, which shows a progress bar in the status bar.
        /// </summary>
        public void Progress(bool inProgress, string label = "", int amountCompleted = 0, int total = 0) => Text = inProgress ? label + " " + amountCompleted + "/" + total : "";
    }

    [As(typeof(SelectedItems))]
    public sealed class SelectedItemsX
    {
        readonly List<SelectedItemX> items;
        public SelectedItemsX(DteX dte)
        {
            var tag = dte.Explorer.Tree.SelectedNode?.Tag;
            var doc = dte.Active?.Doc;
            // The solution node gives the solution as the selected item (no project, no project item), as in Visual Studio.
            items = tag is ProjectX || tag is ProjectItemX || tag is SolutionX ? new List<SelectedItemX> { new SelectedItemX(tag) } : doc?.Item != null ? new List<SelectedItemX> { new SelectedItemX(doc.Item) } : new List<SelectedItemX>();
        }
        public int Count => items.Count;
        /// <summary>
        /// At most one item (the Solution Explorer node, or else the active document's item) in
        /// this stub, unlike Visual Studio, where several selected items can be listed.
        /// </summary>
        public SelectedItem Item(object index) => Host.Wrap<SelectedItem>(items[(int)index - 1]);
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    [As(typeof(SelectedItem))]
    public sealed class SelectedItemX
    {
        readonly object item;
        public SelectedItemX(object item) { this.item = item; }
        public string Name => (item as ProjectX)?.Name ?? (item as ProjectItemX)?.Name ?? System.IO.Path.GetFileNameWithoutExtension(((SolutionX)item).FullName);
        public Project Project => Host.Wrap<Project>(item as ProjectX);
        public ProjectItem ProjectItem => Host.Wrap<ProjectItem>(item as ProjectItemX);
    }

    /// <summary>The add-in loaded into the stand-in, as Visual Studio describes it to itself.</summary>
    [As(typeof(AddIn))]
    public sealed class AddInX
    {
        readonly DteX dte;
        public AddInX(DteX dte, string progId, object instance) { this.dte = dte; ProgID = progId; Instance = instance; Name = progId; }
        public string ProgID { get; }
        public string Name { get; }
        public object Instance;
        public object Object { get => Instance; set => Instance = value; }
        public bool Connected { get; set; }
        public DTE DTE => dte.Face;
        public AddIns Collection => Host.Wrap<AddIns>(dte.AddInsX);
    }

    [As(typeof(AddIns))]
    public sealed class AddInsX
    {
        readonly DteX dte;
        public readonly List<AddInX> Items = new List<AddInX>();
        public AddInsX(DteX dte) { this.dte = dte; }
        public int Count => Items.Count;
        public AddIn Item(object index) => Host.Wrap<AddIn>(index is int i ? Items[i - 1] : Items.First(a => a.ProgID == (string)index));
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        public DTE DTE => dte.Face;
    }

    /// <summary>The event sources an add-in subscribes to; the stand-in raises them as it works.</summary>
    [As(typeof(Events))]
    public sealed class EventsX
    {
        public readonly SolutionEventsX Solution = new SolutionEventsX();
        public readonly WindowEventsX Window = new WindowEventsX();
        public readonly DocumentEventsX Document = new DocumentEventsX();
        readonly DebuggerEventsX debugger = new DebuggerEventsX();
        public readonly BuildEventsX Build = new BuildEventsX();
        public BuildEvents BuildEvents => Host.Wrap<BuildEvents>(Build);
        public SolutionEvents SolutionEvents => Host.Wrap<SolutionEvents>(Solution);
        /// <summary>
        /// The filter is ignored in this stub: every window activation is raised to every
        /// subscriber, unlike Visual Studio, which raises events only for the window given.
        /// </summary>
        public WindowEvents WindowEvents(object windowFilter) => Host.Wrap<WindowEvents>(Window);
        /// <summary>
        /// The filter is ignored here too: every document saved is raised, not only the document
        /// given as in Visual Studio.
        /// </summary>
        public DocumentEvents DocumentEvents(object documentFilter) => Host.Wrap<DocumentEvents>(Document);
        public DebuggerEvents DebuggerEvents => Host.Wrap<DebuggerEvents>(debugger);
    }

    [As(typeof(SolutionEvents), typeof(_dispSolutionEvents_Event))]
    public sealed class SolutionEventsX
    {
        public event _dispSolutionEvents_OpenedEventHandler Opened;
        public event _dispSolutionEvents_AfterClosingEventHandler AfterClosing;
#pragma warning disable CS0067 // subscribed to by the add-in; the stand-in never removes a project
        public event _dispSolutionEvents_ProjectRemovedEventHandler ProjectRemoved;
#pragma warning restore CS0067
        public void RaiseOpened() => Opened?.Invoke();
        public void RaiseAfterClosing() => AfterClosing?.Invoke();
    }

    [As(typeof(WindowEvents), typeof(_dispWindowEvents_Event))]
    public sealed class WindowEventsX
    {
        public event _dispWindowEvents_WindowActivatedEventHandler WindowActivated;
        public void RaiseActivated(WindowX got, WindowX lost) => WindowActivated?.Invoke(Host.Wrap<Window>(got), Host.Wrap<Window>(lost));
    }

    [As(typeof(DocumentEvents), typeof(_dispDocumentEvents_Event))]
    public sealed class DocumentEventsX
    {
        public event _dispDocumentEvents_DocumentSavedEventHandler DocumentSaved;
        public void RaiseSaved(DocumentX doc) => DocumentSaved?.Invoke(Host.Wrap<Document>(doc));
    }

    /// <summary>Raised by Build.BuildSolution before dotnet build starts.</summary>
    [As(typeof(BuildEvents), typeof(_dispBuildEvents_Event))]
    public sealed class BuildEventsX
    {
        public event _dispBuildEvents_OnBuildBeginEventHandler OnBuildBegin;
        public void RaiseBegin() => OnBuildBegin?.Invoke(vsBuildScope.vsBuildScopeSolution, vsBuildAction.vsBuildActionBuild);
    }

    /// <summary>The stand-in never debugs, so these never fire.</summary>
    [As(typeof(DebuggerEvents), typeof(_dispDebuggerEvents_Event))]
#pragma warning disable CS0067
    public sealed class DebuggerEventsX
    {
        public event _dispDebuggerEvents_OnEnterRunModeEventHandler OnEnterRunMode;
        public event _dispDebuggerEvents_OnEnterDesignModeEventHandler OnEnterDesignMode;
    }
#pragma warning restore CS0067

    [As(typeof(FontsAndColorsItems))]
    public sealed class FontsAndColorsItemsX
    {
        public ColorableItems Item(object index) => Host.Wrap<ColorableItems>(new ColorableItemsX((string)index));
    }

    /// <summary>The default text editor colours of Visual Studio 2008 for a display item.</summary>
    [As(typeof(ColorableItems))]
    public sealed class ColorableItemsX
    {
        public ColorableItemsX(string name)
        {
            Name = name;
            // Fixed default colours by item name in this stub, unlike Visual Studio, which gives
            // the colours the user has set.
            var c = name == "Keyword" ? Color.Blue : name == "Comment" ? Color.Green : name == "String" ? Color.Maroon : name.Contains("Selected Text") ? Color.White : Color.Black;
            Foreground = (uint)ColorTranslator.ToWin32(c);
        }
        public string Name { get; }
        public uint Foreground { get; }
        /// <summary>
        /// Background is always white and Bold always false here, whatever the user's settings in
        /// Visual Studio.
        /// </summary>
        public uint Background => (uint)ColorTranslator.ToWin32(Color.White);
        public bool Bold => false;
    }

    /// <summary>SVsShell: package strings (the English key names) and broadcast message sinks.</summary>
    [As(typeof(IVsShell))]
    public sealed class ShellX
    {
        static readonly Dictionary<uint, string> keys = new Dictionary<uint, string>
        {
            [13358] = "Ctrl", [13359] = "Alt", [13360] = "Shift", [13361] = "Bkspce", [13362] = "Tab", [13363] = "Break", [13364] = "Break",
            [13365] = "Space", [13366] = "PgUp", [13367] = "PgDn", [13368] = "Home", [13369] = "Ins", [13370] = "Del", [13387] = "Left Arrow",
            [13388] = "Right Arrow", [13389] = "Up Arrow", [13390] = "Down Arrow", [13391] = "End", [13392] = "Enter", [13393] = "Esc", [13394] = "Clear",
        };
        readonly Dictionary<uint, IVsBroadcastMessageEvents> sinks = new Dictionary<uint, IVsBroadcastMessageEvents>();

        /// <summary>
        /// The package GUID is ignored in this stub: only the key-name strings listed are found,
        /// for any package, unlike Visual Studio, which looks the string up in that package's
        /// resources.
        /// </summary>
        public int LoadPackageString(ref Guid guidPackage, uint resid, out string pbstrOut) => keys.TryGetValue(resid, out pbstrOut) ? 0 : unchecked((int)0x80004005);
        public int AdviseBroadcastMessages(IVsBroadcastMessageEvents pSink, out uint pdwCookie) { sinks[pdwCookie = (uint)sinks.Count + 1] = pSink; return 0; }
        public int UnadviseBroadcastMessages(uint dwCookie) { sinks.Remove(dwCookie); return 0; }
    }

    /// <summary>SVsUIShell: Visual Studio's system colours, from the system's own.</summary>
    [As(typeof(IVsUIShell2))]
    public sealed class UIShellX
    {
        public int GetVSSysColorEx(int dwSysColIndex, out uint pdwRGBval)
        {
            // The colour index is ignored in this stub: every index gives the system Control
            // colour, unlike Visual Studio, which gives its own colour for each index.
            pdwRGBval = (uint)ColorTranslator.ToWin32(SystemColors.Control);
            return 0;
        }
    }

    /// <summary>SVsSolution: a project's hierarchy, which tells the project's type GUIDs.</summary>
    [As(typeof(IVsSolution))]
    public sealed class SolutionServiceX
    {
        readonly SolutionX solution;
        public SolutionServiceX(SolutionX solution) { this.solution = solution; }
        public int GetProjectOfUniqueName(string pszUniqueName, out IVsHierarchy ppHierarchy)
        {
            var p = solution.AllProjects.FirstOrDefault(x => x.UniqueName == pszUniqueName);
            ppHierarchy = p == null ? null : Host.Wrap<IVsHierarchy>(new HierarchyX(p));
            return p == null ? unchecked((int)0x80004005) : 0;
        }
    }

    [As(typeof(IVsHierarchy), typeof(IVsAggregatableProject))]
    public sealed class HierarchyX
    {
        readonly ProjectX project;
        public HierarchyX(ProjectX project) { this.project = project; }
        public int GetAggregateProjectTypeGuids(out string pbstrProjTypeGuids)
        {
            pbstrProjTypeGuids = project.Props.TryGetValue("ProjectTypeGuids", out var g) ? (string)g : project.Kind;
            return 0;
        }
    }
}
