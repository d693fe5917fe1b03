// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using EnvDTE;
using Microsoft.CodeAnalysis.VisualBasic;
using Microsoft.CodeAnalysis.VisualBasic.Syntax;
using SyntaxNode = Microsoft.CodeAnalysis.SyntaxNode;
using CS = Microsoft.CodeAnalysis.CSharp.Syntax;
using Window = EnvDTE.Window;
using Document = EnvDTE.Document;

namespace VisualStudio
{
    /// <summary>An open file: its text buffer and the windows showing it.</summary>
    [As(typeof(Document))]
    public sealed class DocumentX
    {
        public readonly DteX Dte;
        public readonly ProjectItemX Item;
        public readonly TextDocumentX Text;
        public readonly List<WindowX> WindowList = new List<WindowX>();

        public DocumentX(DteX dte, string path, ProjectItemX item)
        {
            Dte = dte; FullName = path; Item = item;
            Text = new TextDocumentX(this, new TextBuffer(File.Exists(path) ? File.ReadAllText(path) : ""));
            Text.Buffer.Dirty = false;
        }

        public string FullName { get; }
        public string Name => System.IO.Path.GetFileName(FullName);
        public string Path => System.IO.Path.GetDirectoryName(FullName) + System.IO.Path.DirectorySeparatorChar;
        public string Kind => EnvDTE.Constants.vsDocumentKindText;
        public string Language => FullName.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) ? "Basic" : FullName.EndsWith(".cs", StringComparison.OrdinalIgnoreCase) ? "CSharp" : FullName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) ? "XML" : "Plain Text";
        public int IndentSize => 4;
        public bool ReadOnly => false;
        public bool Saved { get => !Text.Buffer.Dirty; set => Text.Buffer.Dirty = !value; }
        public DTE DTE => Dte.Face;
        public ProjectItem ProjectItem => Host.Wrap<ProjectItem>(Item);
        /// <summary>
        /// The model kind is ignored, so every call returns the text document. In Visual Studio,
        /// the object returned depends on the kind asked for.
        /// </summary>
        public object Object(string modelKind = "") => Host.Wrap(Text);
        public TextSelection Selection => Text.Selection;
        public Window ActiveWindow => Host.Wrap<Window>(WindowList.FirstOrDefault(w => w == Dte.Active) ?? WindowList.FirstOrDefault());
        public Windows Windows => Host.Wrap<Windows>(new WindowsX(Dte, WindowList));
        public void Activate() => (WindowList.FirstOrDefault() ?? Dte.CodeWindow(this)).Activate();

        public vsSaveStatus Save(string fileName = "")
        {
            Text.Buffer.Save(string.IsNullOrEmpty(fileName) ? FullName : fileName);
            Dte.EventsX.Document.RaiseSaved(this);
            return vsSaveStatus.vsSaveSucceeded;
        }

        public vsSaveStatus Close(vsSaveChanges save = vsSaveChanges.vsSaveChangesPrompt)
        {
            // The prompt offers only Yes and No, and it appears only while the main window is
            // visible. So a close with vsSaveChangesPrompt can never be cancelled, and the method
            // always reports vsSaveSucceeded. Visual Studio's prompt also offers Cancel, which
            // gives vsSaveCancelled.
            if (!Saved && (save == vsSaveChanges.vsSaveChangesYes || save == vsSaveChanges.vsSaveChangesPrompt && Dte.MainForm.Visible
                && MessageBox.Show("Save changes to " + Name + "?", "Microsoft Visual Studio", MessageBoxButtons.YesNo) == DialogResult.Yes)) Save();
            foreach (var w in WindowList.ToList()) w.Dispose();
            Dte.DocumentList.Remove(this);
            return vsSaveStatus.vsSaveSucceeded;
        }

        /// <summary>Brings the code window to the front with the caret at the offset.</summary>
        public void Show(int offset)
        {
            var w = Dte.CodeWindow(this);
            if (Dte.MainForm.Visible) w.Activate();
            w.Editor.SelectionStart = Math.Min(Text.Buffer.Out(Text.Buffer.Text.Substring(0, Text.Buffer.Clamp(offset))).Length, w.Editor.TextLength);
            w.Editor.ScrollToCaret();
        }
    }

    /// <summary>A window: code, designer, tool window or the main window, each shown as a form of its own.</summary>
    [As(typeof(Window))]
    public sealed class WindowX
    {
        readonly DteX dte;
        public readonly Form Form;
        public readonly vsWindowType WType;
        public readonly DocumentX Doc;
        public TextBox Editor;
        public object Obj;
        /// <summary>The window that was active when this one became active: it is active again when this one closes, as in Visual Studio.</summary>
        public WindowX Before;

        public WindowX(DteX dte, vsWindowType type, string objectKind, string caption, DocumentX doc, Form form = null)
        {
            this.dte = dte; WType = type; ObjectKind = objectKind; Doc = doc;
            // Documents open under the main window, tool windows to their right.
            Form = form ?? new Form { Text = caption, Owner = dte.MainForm, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual,
                Bounds = doc != null ? new Rectangle(0, 120, 760, 560) : new Rectangle(765, 120, 255, 560) };
            if (form == null) Form.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Close(); } };
            Form.Activated += (s, e) => dte.Active = this;
            Form.KeyPreview = true;
            Form.KeyDown += (s, e) => e.Handled = e.SuppressKeyPress = dte.Shortcut(e.KeyData);
            if (doc != null) doc.WindowList.Add(this);
            if (WType != vsWindowType.vsWindowTypeMainWindow) dte.WindowList.Add(this);
        }

        /// <summary>Makes this a code window: an editor kept in step with the text buffer and selection.</summary>
        public void ShowText()
        {
            var text = Doc.Text;
            Editor = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, WordWrap = false, AcceptsTab = true, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 10), Text = text.Buffer.Raw };
            Form.Controls.Add(Editor);
            bool busy = false;
            int ToBuffer(int i) => TextBuffer.In(Editor.Text.Substring(0, Math.Min(i, Editor.TextLength))).Length;
            int ToEditor(int o) => text.Buffer.Out(text.Buffer.Text.Substring(0, text.Buffer.Clamp(o))).Length;
            void Push() { if (busy) return; busy = true; int a = ToEditor(text.Sel.Anchor.Offset), b = ToEditor(text.Sel.Active.Offset); Editor.Select(Math.Min(a, b), Math.Abs(b - a)); busy = false; }
            text.Buffer.Changed += () => { if (busy) return; busy = true; Editor.Text = text.Buffer.Raw; busy = false; Push(); };
            text.Sel.Moved += Push;
            Editor.TextChanged += (s, e) => { if (busy) return; busy = true; text.Buffer.SetText(Editor.Text); busy = false; };
            void Pull() { if (busy) return; busy = true; text.Sel.Select(ToBuffer(Editor.SelectionStart), ToBuffer(Editor.SelectionStart + Editor.SelectionLength)); busy = false; }
            Editor.KeyUp += (s, e) => Pull();
            Editor.MouseUp += (s, e) => Pull();
            Obj = new TextWindowX(this);
            Push();
        }

        public bool Fits(string viewKind) =>
            viewKind == EnvDTE.Constants.vsViewKindAny || viewKind == EnvDTE.Constants.vsViewKindPrimary || (viewKind == EnvDTE.Constants.vsViewKindDesigner) == (WType == vsWindowType.vsWindowTypeDesigner);

        public string Kind => Doc != null ? "Document" : "Tool";
        public string ObjectKind { get; }
        public vsWindowType Type => Doc != null ? vsWindowType.vsWindowTypeDocument : WType;
        public object Object => Designer?.DesignerHost ?? Host.Wrap(Obj);
        public DesignerX Designer;
        public Document Document => Host.Wrap<Document>(Doc);
        public ProjectItem ProjectItem => Host.Wrap<ProjectItem>(Doc?.Item);
        public Project Project => Host.Wrap<Project>(Doc?.Item?.Project);
        public TextSelection Selection => Doc?.Selection;
        public DTE DTE => dte.Face;
        public string Caption { get => Form.Text; set => Form.Text = value; }
        // Without the main window (job mode) no form is shown: a document's window counts as shown, as its tab would be.
        public bool Visible
        {
            get => Form.Visible || Doc != null && !dte.MainForm.Visible;
            set { if (value && !Form.Visible) Form.Show(); else if (!value) Form.Hide(); }
        }
        public int Width { get => Form.Width; set => Form.Width = value; }
        public int Height { get => Form.Height; set => Form.Height = value; }
        public bool AutoHides { get; set; }
        // Every window here is a form of its own; a window set to dock only remembers it.
        bool floating = true;
        public bool IsFloating { get => WType != vsWindowType.vsWindowTypeMainWindow && floating; set => floating = value; }
        public bool Linkable => false;
        public IntPtr HWnd => Form.Handle;

        public void Activate()
        {
            dte.Active = this;
            if (!dte.MainForm.Visible) return;
            Visible = true;
            Form.Activate();
        }

        public void Close(vsSaveChanges save = vsSaveChanges.vsSaveChangesNo)
        {
            if (Doc != null && Doc.WindowList.Count == 1) Doc.Close(save);
            else if (Doc != null) Dispose();
            else Visible = false;
        }

        public void Dispose()
        {
            Doc?.WindowList.Remove(this);
            dte.WindowList.Remove(this);
            if (dte.Active == this) dte.Active = dte.WindowList.Contains(Before) ? Before : null;
            Designer?.Surface.Dispose();
            Form.Dispose();
        }
    }

    [As(typeof(TextWindow))]
    public sealed class TextWindowX
    {
        readonly WindowX window;
        public TextWindowX(WindowX window) { this.window = window; }
        public Window Parent => Host.Wrap<Window>(window);
        public TextSelection Selection => window.Doc.Selection;
    }

    [As(typeof(Windows), typeof(EnvDTE80.Windows2))]
    public sealed class WindowsX
    {
        readonly DteX dte;
        readonly List<WindowX> items;
        public WindowsX(DteX dte, List<WindowX> items) { this.dte = dte; this.items = items; }
        public int Count => items.Count;
        public DTE DTE => dte.Face;
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
        public Window Item(object index) => Host.Wrap<Window>(index is int i ? items[i - 1]
            : items.FirstOrDefault(w => string.Equals(w.ObjectKind, (string)index, StringComparison.OrdinalIgnoreCase) || w.Caption == (string)index) ?? throw new ArgumentException("No window " + index));

        /// <summary>A tool window hosting an add-in's control created by its ProgId.</summary>
        public Window CreateToolWindow(AddIn addInInst, string progID, string caption, string guidPosition, ref object docObj)
        {
            docObj = Microsoft.VisualBasic.Interaction.CreateObject(progID);
            return Host.Wrap<Window>(dte.ToolWindow(caption, guidPosition, docObj as Control));
        }

        /// <summary>A tool window hosting a UserControl of an assembly.</summary>
        public Window CreateToolWindow2(AddIn addin, string assembly, string className, string caption, string guidPosition, ref object controlObject)
        {
            controlObject = Assembly.LoadFrom(assembly).CreateInstance(className);
            return Host.Wrap<Window>(dte.ToolWindow(caption, guidPosition, (Control)controlObject));
        }
    }

    /// <summary>Solution Explorer's tree as UIHierarchy.</summary>
    [As(typeof(UIHierarchy))]
    public sealed class UIHierarchyX
    {
        readonly DteX dte;
        public readonly TreeView Tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        public UIHierarchyX(DteX dte)
        {
            this.dte = dte;
            Tree.NodeMouseDoubleClick += (s, e) => DoDefaultAction();
        }

        public void Refresh()
        {
            Tree.Nodes.Clear();
            var s = dte.SolutionX;
            if (!s.IsOpen) return;
            var root = Tree.Nodes.Add("Solution '" + System.IO.Path.GetFileNameWithoutExtension(s.FullName) + "'");
            root.Tag = s;
            foreach (var p in s.AllProjects.Where(p => p.ParentItem == null)) Add(root.Nodes, p.Name, p, p.Items);
            root.Expand();
        }

        static void Add(TreeNodeCollection nodes, string name, object tag, ProjectItemsX items)
        {
            var node = nodes.Add(name);
            node.Tag = tag;
            foreach (ProjectItemX i in items)
                if (i.SubProjectX != null) Add(node.Nodes, i.SubProjectX.Name, i.SubProjectX, i.SubProjectX.Items);
                else Add(node.Nodes, i.Name, i, i.Children);
        }

        public UIHierarchyItems UIHierarchyItems => Host.Wrap<UIHierarchyItems>(new UIHierarchyItemsX(this, Tree.Nodes, null));
        /// <summary>
        /// A TreeView selects one node at a time, so this array holds at most one item. In Visual
        /// Studio's Solution Explorer, several items can be selected at once.
        /// </summary>
        public object SelectedItems => Tree.SelectedNode == null ? new object[0] : new object[] { Host.Wrap(new UIHierarchyItemX(this, Tree.SelectedNode)) };
        public DTE DTE => dte.Face;

        /// <summary>Opens the selected file, as a double click does.</summary>
        public void DoDefaultAction()
        {
            if (Tree.SelectedNode?.Tag is ProjectItemX i && i.Kind == EnvDTE.Constants.vsProjectItemKindPhysicalFile) i.Open();
            else Tree.SelectedNode?.Toggle();
        }
    }

    [As(typeof(UIHierarchyItems))]
    public sealed class UIHierarchyItemsX
    {
        readonly UIHierarchyX tree;
        readonly TreeNodeCollection nodes;
        readonly TreeNode owner;
        public UIHierarchyItemsX(UIHierarchyX tree, TreeNodeCollection nodes, TreeNode owner) { this.tree = tree; this.nodes = nodes; this.owner = owner; }
        public int Count => nodes.Count;
        public bool Expanded
        {
            get => owner == null || owner.IsExpanded;
            set { if (owner == null) return; if (value) owner.Expand(); else owner.Collapse(true); }
        }
        public object Parent => owner == null ? Host.Wrap(tree) : Host.Wrap(new UIHierarchyItemX(tree, owner));
        public UIHierarchyItem Item(object index) => Host.Wrap<UIHierarchyItem>(new UIHierarchyItemX(tree, index is int i ? nodes[i - 1] : nodes.Cast<TreeNode>().First(n => n.Text == (string)index)));
        public IEnumerator GetEnumerator() => nodes.Cast<TreeNode>().Select(n => new UIHierarchyItemX(tree, n)).ToList().GetEnumerator();
    }

    [As(typeof(UIHierarchyItem))]
    public sealed class UIHierarchyItemX
    {
        readonly UIHierarchyX tree;
        readonly TreeNode node;
        public UIHierarchyItemX(UIHierarchyX tree, TreeNode node) { this.tree = tree; this.node = node; }
        public string Name => node.Text;
        public object Object => Host.Wrap(node.Tag);
        public bool IsSelected => tree.Tree.SelectedNode == node;
        public UIHierarchyItems UIHierarchyItems => Host.Wrap<UIHierarchyItems>(new UIHierarchyItemsX(tree, node.Nodes, node));
        public UIHierarchyItems Collection => Host.Wrap<UIHierarchyItems>(new UIHierarchyItemsX(tree, node.Parent?.Nodes ?? tree.Tree.Nodes, node.Parent));
        /// <summary>
        /// The selection type is ignored, and the node always replaces the current selection. In
        /// Visual Studio, vsUISelectionTypeToggle and vsUISelectionTypeExtend add to the selection
        /// instead.
        /// </summary>
        public void Select(vsUISelectionType how) => tree.Tree.SelectedNode = node;
        public override bool Equals(object o) => o is UIHierarchyItemX x && x.node == node;
        public override int GetHashCode() => node.GetHashCode();
    }

    /// <summary>The Toolbox: one tab of Windows Forms controls; the selected one is the item being dropped.</summary>
    [As(typeof(ToolBox))]
    public sealed class ToolBoxX
    {
        public readonly ListBox List = new ListBox { Dock = DockStyle.Fill };
        /// <summary>
        /// The Toolbox is a fixed list of ten entries that starts on Pointer, with only the one tab
        /// that ActiveTab returns. Unlike Visual Studio's Toolbox, it has no way to add items or
        /// tabs.
        /// </summary>
        public ToolBoxX() { List.Items.AddRange(new object[] { "Pointer", "Button", "CheckBox", "ComboBox", "GroupBox", "Label", "ListBox", "Panel", "RadioButton", "TextBox" }); List.SelectedIndex = 0; }
        public ToolBoxTab ActiveTab => Host.Wrap<ToolBoxTab>(new ToolBoxTabX(this));
    }

    [As(typeof(ToolBoxTab))]
    public sealed class ToolBoxTabX
    {
        readonly ToolBoxX box;
        public ToolBoxTabX(ToolBoxX box) { this.box = box; }
        public string Name => "All Windows Forms";
        public ToolBoxItems ToolBoxItems => Host.Wrap<ToolBoxItems>(new ToolBoxItemsX(box));
    }

    [As(typeof(ToolBoxItems))]
    public sealed class ToolBoxItemsX
    {
        readonly ToolBoxX box;
        public ToolBoxItemsX(ToolBoxX box) { this.box = box; }
        public int Count => box.List.Items.Count;
        public ToolBoxItem SelectedItem => box.List.SelectedItem == null ? null : Host.Wrap<ToolBoxItem>(new ToolBoxItemX((string)box.List.SelectedItem));
        public IEnumerator GetEnumerator() => box.List.Items.Cast<string>().Select(n => new ToolBoxItemX(n)).ToList().GetEnumerator();
    }

    [As(typeof(ToolBoxItem))]
    public sealed class ToolBoxItemX
    {
        public ToolBoxItemX(string name) { Name = name; }
        public string Name { get; }
    }

    /// <summary>The Windows Forms designer of a form: a DesignSurface loaded from the form's InitializeComponent.</summary>
    public sealed class DesignerX
    {
        public readonly DesignSurface Surface;
        public readonly IDesignerHost DesignerHost;
        readonly Dictionary<string, object> names = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        // As Visual Studio's designers (Mono's System.Design has none of these): a group box and a tab control get a parent
        // control designer (a tab page has the panel's), a tool strip and a menu item hold their items.
        static DesignerX()
        {
            foreach (var t in new[] { typeof(GroupBox), typeof(TabControl) }) TypeDescriptor.AddAttributes(t, new DesignerAttribute(typeof(System.Windows.Forms.Design.ParentControlDesigner), typeof(IDesigner)));
            TypeDescriptor.AddAttributes(typeof(ToolStrip), new DesignerAttribute(typeof(ToolStripDesignerX)));
            TypeDescriptor.AddAttributes(typeof(ToolStripDropDownItem), new DesignerAttribute(typeof(ToolStripItemDesignerX)));
        }

        public DesignerX(DocumentX doc)
        {
            var services = new ServiceContainer();
            Surface = new DesignSurface(services);
            services.AddService(typeof(IEventBindingService), new EventBindingX(Surface, doc));
            var designerFile = System.IO.Path.ChangeExtension(doc.FullName, ".Designer" + System.IO.Path.GetExtension(doc.FullName));
            Surface.BeginLoad(File.Exists(designerFile) ? RootType(designerFile) : typeof(Form));
            DesignerHost = (IDesignerHost)Surface.GetService(typeof(IDesignerHost));
            ((IExtenderProviderService)Surface.GetService(typeof(IExtenderProviderService)))?.AddExtenderProvider(new DesignPropertiesX());
            var root = (Control)DesignerHost.RootComponent;
            root.Site.Name = System.IO.Path.GetFileNameWithoutExtension(doc.FullName);
            if (!File.Exists(designerFile)) return;
            var tree = VisualBasicSyntaxTree.ParseText(File.ReadAllText(designerFile));
            var init = tree.GetRoot().DescendantNodes().OfType<MethodBlockSyntax>().FirstOrDefault(m => m.SubOrFunctionStatement.Identifier.Text == "InitializeComponent");
            // A statement that throws while running is skipped without any message. Statements
            // that are not among the plain forms Run and RunCs handle are passed over silently.
            // Visual Studio's designer reports such load errors instead.
            foreach (var st in init?.Statements ?? default)
                try { Run(st, root); } catch (Exception) { }
            if (designerFile.EndsWith(".cs")) // a C# form (FORM.Designer.cs): the same statements in C#
                foreach (var st in Microsoft.CodeAnalysis.CSharp.CSharpSyntaxTree.ParseText(File.ReadAllText(designerFile)).GetRoot().DescendantNodes().OfType<CS.MethodDeclarationSyntax>().FirstOrDefault(m => m.Identifier.Text == "InitializeComponent")?.Body?.Statements ?? default)
                    try { RunCs(st, root); } catch (Exception) { }
            foreach (IComponent c in DesignerHost.Container.Components) loaded[c] = Values(c);
            var opened = new Stack<string>();
            DesignerHost.TransactionOpened += (s, e) => opened.Push(((IDesignerHost)s).TransactionDescription);
            DesignerHost.TransactionClosed += (s, e) => transactions.Add("transaction \"" + (opened.Count > 0 ? opened.Pop() : "") + "\" " + (e.TransactionCommitted ? "committed" : "cancelled"));
            // As Visual Studio's undo engine: a cancelled transaction takes back the changes and renames made in it.
            var undo = new Stack<Action>();
            var changes = (IComponentChangeService)DesignerHost.GetService(typeof(IComponentChangeService));
            changes.ComponentChanged += (s, e) => { if (DesignerHost.InTransaction && e.Member is PropertyDescriptor p) undo.Push(() => p.SetValue(e.Component, e.OldValue)); };
            changes.ComponentRename += (s, e) => { if (DesignerHost.InTransaction) undo.Push(() => ((IComponent)e.Component).Site.Name = e.OldName); };
            DesignerHost.TransactionClosed += (s, e) =>
            {
                if (opened.Count > 0) return;
                if (!e.TransactionCommitted) while (undo.Count > 0) try { undo.Pop()(); } catch (Exception) { }
                undo.Clear();
            };
        }

        readonly List<string> transactions = new List<string>();

        readonly Dictionary<IComponent, Dictionary<string, string>> loaded = new Dictionary<IComponent, Dictionary<string, string>>();
        static Dictionary<string, string> Values(IComponent c) => TypeDescriptor.GetProperties(c).Cast<PropertyDescriptor>().Where(p => p.IsBrowsable && !p.IsReadOnly || p.Name == "Modifiers")
            .ToDictionary(p => p.Name, p => { try { return System.Convert.ToString(p.GetValue(c), System.Globalization.CultureInfo.InvariantCulture); } catch (Exception) { return "?"; } });

        /// <summary>The designer transactions closed since the form was loaded, then per component: "Name | Text | TabIndex" and the
        /// properties whose value changed since then (P=V).</summary>
        public IEnumerable<string> Describe() => transactions.Concat(DesignerHost.Container.Components.Cast<IComponent>().Select(c =>
        {
            var now = Values(c);
            var changed = loaded.TryGetValue(c, out var was) ? now.Where(p => p.Key != "Name" && p.Key != "Text" && p.Key != "TabIndex" && was.TryGetValue(p.Key, out var v) && v != p.Value).Select(p => p.Key + "=" + p.Value) : new[] { "(added)" };
            return string.Join(" | ", new[] { c.Site?.Name, now.TryGetValue("Text", out var t) ? t : "", now.TryGetValue("TabIndex", out var i) ? i : "" }) + (changed.Any() ? "  " + string.Join(", ", changed) : "");
        }));

        /// <summary>The root's type that the designer file declares (VB's Inherits, C#'s base list): a user control's or a form's; a form when it names none.</summary>
        static Type RootType(string designerFile)
        {
            var text = File.ReadAllText(designerFile);
            var name = designerFile.EndsWith(".cs") ? Microsoft.CodeAnalysis.CSharp.CSharpSyntaxTree.ParseText(text).GetRoot().DescendantNodes().OfType<CS.BaseListSyntax>().FirstOrDefault()?.Types.First().Type.ToString()
                : VisualBasicSyntaxTree.ParseText(text).GetRoot().DescendantNodes().OfType<InheritsStatementSyntax>().FirstOrDefault()?.Types.First().ToString();
            var type = name == null ? null : FindType(name);
            return typeof(Control).IsAssignableFrom(type) ? type : typeof(Form);
        }

        /// <summary>Runs the plain statements of InitializeComponent: Me.x = New T(), Me.x.P = v, Me.x.Controls.Add(Me.y), Me.x.Items.AddRange(New T() {Me.y}).</summary>
        void Run(StatementSyntax st, Control root)
        {
            if (st is AssignmentStatementSyntax a && a.Left is MemberAccessExpressionSyntax left)
                Assign(left.Expression, left.Name.ToString(), a.Right is ObjectCreationExpressionSyntax create && left.Expression is MeExpressionSyntax ? create.Type.ToString() : null, a.Right, root);
            else if (st is ExpressionStatementSyntax e && e.Expression is InvocationExpressionSyntax call && call.Expression is MemberAccessExpressionSyntax m)
                Call(m.Expression, m.Name.ToString(), call.ArgumentList.Arguments.Select(x => x.GetExpression()), root);
        }

        /// <summary>The same statements in C#: this.x = new T(); this.x.P = v; this.x.Controls.Add(this.y); this.x.Items.AddRange(new T[] { this.y });</summary>
        void RunCs(CS.StatementSyntax st, Control root)
        {
            var e = (st as CS.ExpressionStatementSyntax)?.Expression;
            if (e is CS.AssignmentExpressionSyntax a && a.OperatorToken.Text == "=" && a.Left is CS.MemberAccessExpressionSyntax left)
                Assign(left.Expression, left.Name.ToString(), a.Right is CS.ObjectCreationExpressionSyntax create && left.Expression is CS.ThisExpressionSyntax ? create.Type.ToString() : null, a.Right, root);
            else if (e is CS.InvocationExpressionSyntax call && call.Expression is CS.MemberAccessExpressionSyntax m)
                Call(m.Expression, m.Name.ToString(), call.ArgumentList.Arguments.Select(x => x.Expression), root);
        }

        /// <summary>owner.name = value; a component of the form when the value creates one (created: its type's name).</summary>
        void Assign(SyntaxNode owner, string name, string created, SyntaxNode value, Control root)
        {
            var type = created == null ? null : FindType(created);
            if (typeof(IComponent).IsAssignableFrom(type))
            {
                // Mono's designer gives a new control its name as text; a loaded control has only the text InitializeComponent sets.
                var component = names[name] = DesignerHost.CreateComponent(type, name);
                if (component is Control control && control.Text == name) control.Text = "";
                return;
            }
            var o = Eval(owner, root);
            var prop = TypeDescriptor.GetProperties(o)[name];
            prop?.SetValue(o, Convert(Eval(value, root), prop.PropertyType));
        }

        /// <summary>x.Controls.Add(y) puts a control in its parent, x.AddRange(array) puts the items in a collection (e.g. a menu's).</summary>
        void Call(SyntaxNode x, string method, IEnumerable<SyntaxNode> args, Control root)
        {
            if (method == "Add" && Eval(x, root) is Control.ControlCollection controls)
                controls.Add((Control)Eval(args.First(), root));
            else if (method == "AddRange" && Eval(x, root) is object items && Eval(args.First(), root) is Array array)
                items.GetType().GetMethod("AddRange", new[] { array.GetType() }).Invoke(items, new object[] { array });
        }

        object Eval(SyntaxNode e, Control root)
        {
            switch (e)
            {
                case MeExpressionSyntax or CS.ThisExpressionSyntax: return root;
                case LiteralExpressionSyntax l: return l.Token.Value;
                case CS.LiteralExpressionSyntax l: return l.Token.Value;
                case UnaryExpressionSyntax u: return -System.Convert.ToDouble(Eval(u.Operand, root));
                case CS.PrefixUnaryExpressionSyntax u: return -System.Convert.ToDouble(Eval(u.Operand, root));
                case CS.ParenthesizedExpressionSyntax p: return Eval(p.Expression, root);
                case CS.CastExpressionSyntax c: return Convert(Eval(c.Expression, root), FindType(c.Type.ToString()));
                case ObjectCreationExpressionSyntax n: return Create(FindType(n.Type.ToString()), n.ArgumentList?.Arguments.Select(x => Eval(x.GetExpression(), root)).ToArray() ?? new object[0]);
                case CS.ObjectCreationExpressionSyntax n: return Create(FindType(n.Type.ToString()), n.ArgumentList?.Arguments.Select(x => Eval(x.Expression, root)).ToArray() ?? new object[0]);
                case ArrayCreationExpressionSyntax n: return NewArray(FindType(n.Type.ToString()), n.Initializer.Initializers.Select(x => Eval(x, root)).ToArray());
                case CS.ArrayCreationExpressionSyntax n: return NewArray(FindType(n.Type.ElementType.ToString()), n.Initializer.Expressions.Select(x => Eval(x, root)).ToArray());
                case MemberAccessExpressionSyntax m: return Member(m.Expression, m.Name.ToString(), root);
                case CS.MemberAccessExpressionSyntax m: return Member(m.Expression, m.Name.ToString(), root);
                case BinaryExpressionSyntax b when b.OperatorToken.Text.Equals("Or", StringComparison.OrdinalIgnoreCase): return Or(Eval(b.Left, root), Eval(b.Right, root));
                case CS.BinaryExpressionSyntax b when b.OperatorToken.Text == "|": return Or(Eval(b.Left, root), Eval(b.Right, root));
            }
            throw new NotSupportedException(e.ToString());
        }

        static object Create(Type t, object[] args)
        {
            var ctor = t.GetConstructors().First(c => c.GetParameters().Length == args.Length);
            return ctor.Invoke(ctor.GetParameters().Select((p, i) => Convert(args[i], p.ParameterType)).ToArray());
        }

        static object Or(object x, object y) => Enum.ToObject(x.GetType(), System.Convert.ToInt64(x) | System.Convert.ToInt64(y));

        static Array NewArray(Type t, object[] items)
        {
            var array = Array.CreateInstance(t, items.Length);
            items.CopyTo(array, 0);
            return array;
        }

        /// <summary>x.name: a component of the form (Me.name), an enumeration's value or a property's.</summary>
        object Member(SyntaxNode x, string name, Control root)
        {
            if (x is MeExpressionSyntax or CS.ThisExpressionSyntax && names.TryGetValue(name, out var c)) return c;
            var enumType = FindType(x.ToString());
            if (enumType != null) return Enum.Parse(enumType, name);
            var owner = Eval(x, root);
            return TypeDescriptor.GetProperties(owner)[name].GetValue(owner);
        }

        static object Convert(object v, Type t) => v == null || t.IsInstanceOfType(v) ? v : t.IsEnum ? Enum.ToObject(t, v) : System.Convert.ChangeType(v, t);

        static Type FindType(string name)
        {
            name = name.Replace("Global.", "");
            return new[] { typeof(Form), typeof(Point), typeof(object) }.Select(t => t.Assembly.GetType(name)).FirstOrDefault(t => t != null)
                ?? new[] { "System.Windows.Forms.", "System.Drawing." }.Select(ns => typeof(Form).Assembly.GetType(ns + name) ?? typeof(Point).Assembly.GetType(ns + name)).FirstOrDefault(t => t != null);
        }
    }

    /// <summary>As Visual Studio's tool strip designers (Mono has none): a menu's or tool strip's items, and a menu item's drop-down items, are the components it holds.</summary>
    public sealed class ToolStripDesignerX : System.Windows.Forms.Design.ControlDesigner
    {
        public override ICollection AssociatedComponents => ((ToolStrip)Control).Items;
    }

    public sealed class ToolStripItemDesignerX : ComponentDesigner
    {
        public override ICollection AssociatedComponents => ((ToolStripDropDownItem)Component).DropDownItems;
    }

    /// <summary>As Visual Studio's designer, gives every component the design-time properties Name (its site's name) and Modifiers (Friend by default).</summary>
    [ProvideProperty("Name", typeof(IComponent)), ProvideProperty("Modifiers", typeof(IComponent))]
    public sealed class DesignPropertiesX : System.ComponentModel.IExtenderProvider
    {
        readonly Dictionary<IComponent, System.CodeDom.MemberAttributes> modifiers = new Dictionary<IComponent, System.CodeDom.MemberAttributes>();
        public bool CanExtend(object o) => o is IComponent;
        [DesignOnly(true), ParenthesizePropertyName(true), Category("Design")] public string GetName(IComponent c) => c.Site?.Name;
        public void SetName(IComponent c, string name) { c.Site.Name = name; if (c is Control control) control.Name = name; }
        [DesignOnly(true), Category("Design"), DefaultValue(System.CodeDom.MemberAttributes.Assembly)]
        public System.CodeDom.MemberAttributes GetModifiers(IComponent c) => modifiers.TryGetValue(c, out var m) ? m : System.CodeDom.MemberAttributes.Assembly;
        public void SetModifiers(IComponent c, System.CodeDom.MemberAttributes value) => modifiers[c] = value;
    }

    /// <summary>Event handlers of the designed form: names made from the component and event, code shown in the form's code window.</summary>
    public sealed class EventBindingX : EventBindingService
    {
        readonly DocumentX doc;
        public EventBindingX(IServiceProvider provider, DocumentX doc) : base(provider) { this.doc = doc; }
        protected override string CreateUniqueMethodName(IComponent component, EventDescriptor e) => component.Site.Name + "_" + e.Name;
        /// <summary>
        /// No existing methods are offered, so the Properties window's event list shows none of the
        /// handlers already in the code. Visual Studio lists the compatible methods of the designed
        /// class there.
        /// </summary>
        protected override ICollection GetCompatibleMethods(EventDescriptor e) => new string[0];
        protected override bool ShowCode() { doc.Dte.CodeWindow(doc).Activate(); return true; }
        protected override bool ShowCode(int lineNumber) { doc.Text.Sel.MoveToLineAndOffset(lineNumber, 1); doc.Show(doc.Text.Sel.Active.Offset); return true; }
        protected override bool ShowCode(IComponent component, EventDescriptor e, string methodName)
        {
            int i = doc.Text.Buffer.Text.IndexOf(" " + methodName + "(", StringComparison.OrdinalIgnoreCase);
            doc.Show(Math.Max(0, i + 1));
            return true;
        }
    }
}
