// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using EnvDTE;
using VSLangProj;

namespace VisualStudio
{
    /// <summary>A property page: names and values; an unknown name throws, as in Visual Studio.</summary>
    [As(typeof(Properties))]
    public sealed class PropertiesX
    {
        readonly Dictionary<string, PropertyX> items = new Dictionary<string, PropertyX>(StringComparer.OrdinalIgnoreCase);
        public PropertiesX(IEnumerable<KeyValuePair<string, object>> values) { foreach (var kv in values) items[kv.Key] = new PropertyX(kv.Key, kv.Value); }
        public int Count => items.Count;
        public Property Item(object index) =>
            Host.Wrap<Property>(index is int i ? items.Values.ElementAt(i - 1) : items.TryGetValue(index.ToString(), out var p) ? p : throw new ArgumentException("Property not found: " + index));
        public IEnumerator GetEnumerator() => items.Values.GetEnumerator();
    }

    [As(typeof(Property))]
    public sealed class PropertyX
    {
        public PropertyX(string name, object value) { Name = name; Value = value; }
        public string Name { get; }
        /// <summary>
        /// Setting Value changes only this object: each Properties read builds new PropertyX
        /// objects from the owner's dictionary, so the change is not kept and later reads give the
        /// old value. Visual Studio instead applies the change to the solution, project or item.
        /// </summary>
        public object Value { get; set; }
        public object Object => Value;
    }

    [As(typeof(_Solution), typeof(Solution), typeof(SolutionClass))]
    public sealed class SolutionX
    {
        public readonly DteX Dte;
        public readonly List<ProjectX> AllProjects = new List<ProjectX>();
        public List<string> ConfigNames = new List<string>();
        public SolutionX(DteX dte) { Dte = dte; SolutionBuildX = new SolutionBuildX(this); }

        public string FullName { get; private set; } = "";
        public string Dir => Path.GetDirectoryName(FullName);
        public bool IsOpen => FullName != "";
        public DTE DTE => Dte.Face;
        public readonly SolutionBuildX SolutionBuildX;
        public SolutionBuild SolutionBuild => Host.Wrap<SolutionBuild>(SolutionBuildX);
        IEnumerable<ProjectX> TopLevel => AllProjects.Where(p => p.ParentItem == null);
        public Projects Projects => Host.Wrap<Projects>(new ProjectsX(this, TopLevel));
        public IEnumerator GetEnumerator() => TopLevel.ToList().GetEnumerator();
        /// <summary>
        /// StartupProject here is the first top-level VB or C# project in .sln order. Visual Studio
        /// reports the project chosen as startup project in the solution's settings.
        /// </summary>
        public Properties Properties => Host.Wrap<Properties>(new PropertiesX(new Dictionary<string, object> {
            ["Name"] = Path.GetFileNameWithoutExtension(FullName), ["Path"] = FullName, ["Description"] = "",
            ["ActiveConfig"] = SolutionBuildX.Active.Name + "|" + SolutionBuildX.Active.PlatformName,
            ["StartupProject"] = TopLevel.FirstOrDefault(p => p.Language != null)?.Name ?? "" }));

        public ProjectItem FindProjectItem(string fileName) =>
            Host.Wrap<ProjectItem>(AllProjects.SelectMany(p => p.Items.All()).FirstOrDefault(i => string.Equals(i.Path, Path.GetFullPath(fileName), StringComparison.OrdinalIgnoreCase)));

        /// <summary>Reads the .sln: its projects, solution folders, nesting and configurations.</summary>
        public void Open(string fileName)
        {
            Close();
            FullName = Path.GetFullPath(fileName);
            var text = File.ReadAllText(FullName);
            var byGuid = new Dictionary<string, ProjectX>(StringComparer.OrdinalIgnoreCase);
            foreach (Match m in Regex.Matches(text, "^Project\\(\"(\\{[^}]+\\})\"\\)\\s*=\\s*\"([^\"]*)\",\\s*\"([^\"]*)\",\\s*\"(\\{[^}]+\\})\"", RegexOptions.Multiline))
            {
                var p = new ProjectX(this, m.Groups[1].Value.ToUpperInvariant(), m.Groups[2].Value, Path.Combine(Dir, m.Groups[3].Value.Replace('\\', '/')));
                AllProjects.Add(p);
                byGuid[m.Groups[4].Value] = p;
            }
            foreach (Match m in Regex.Matches(text, @"^\s*(\{[^}]+\})\s*=\s*(\{[^}]+\})\s*$", RegexOptions.Multiline))
                if (byGuid.TryGetValue(m.Groups[1].Value, out var child) && byGuid.TryGetValue(m.Groups[2].Value, out var parent) && parent.IsFolder)
                    parent.Items.Add(child.ParentItem = new ProjectItemX(parent, parent.Items, child.Name, null) { SubProjectX = child });
            ConfigNames = Regex.Matches(text, @"^\s*([^|=\r\n]+)\|([^=\r\n]+?)\s*=\s*\1\|\2\s*$", RegexOptions.Multiline).Cast<Match>()
                .Select(m => m.Groups[1].Value.Trim() + "|" + m.Groups[2].Value.Trim()).Distinct().ToList();
            if (ConfigNames.Count == 0) ConfigNames.Add("Debug|Any CPU");
            SolutionBuildX.ActiveName = ConfigNames[0];
            Dte.Explorer?.Refresh();
            Dte.EventsX.Solution.RaiseOpened();
        }

        public void Close(bool saveFirst = false)
        {
            foreach (var d in Dte.DocumentList.ToList()) d.Close(saveFirst ? vsSaveChanges.vsSaveChangesYes : vsSaveChanges.vsSaveChangesNo);
            if (!IsOpen) return;
            AllProjects.Clear();
            FullName = "";
            Dte.Explorer?.Refresh();
            Dte.EventsX.Solution.RaiseAfterClosing();
        }
    }

    [As(typeof(Projects))]
    public sealed class ProjectsX
    {
        readonly SolutionX solution;
        readonly List<ProjectX> items;
        public ProjectsX(SolutionX solution, IEnumerable<ProjectX> items) { this.solution = solution; this.items = items.ToList(); }
        public int Count => items.Count;
        public Project Item(object index) => Host.Wrap<Project>(index is int i ? items[i - 1] : items.FirstOrDefault(p => p.UniqueName == (string)index || p.Name == (string)index) ?? throw new ArgumentException("No project " + index));
        public IEnumerator GetEnumerator() => items.GetEnumerator();
        public DTE DTE => solution.DTE;
        public DTE Parent => solution.DTE;
    }

    /// <summary>A project of the solution, read from its project file (or a solution folder).</summary>
    [As(typeof(Project))]
    public sealed class ProjectX
    {
        public readonly SolutionX Solution;
        public readonly ProjectItemsX Items;
        public readonly Dictionary<string, object> Props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        readonly XElement xml;
        public ProjectItemX ParentItem;
        public readonly List<ReferenceX> RefList = new List<ReferenceX>();
        public readonly List<string> ImportList = new List<string>();
        public readonly ConfigurationManagerX Configs;

        public ProjectX(SolutionX solution, string kind, string name, string path)
        {
            Solution = solution; Kind = kind; Name = name; FullName = path;
            Items = new ProjectItemsX(this, null);
            Configs = new ConfigurationManagerX(this);
            if (IsFolder) { Kind = EnvDTE.Constants.vsProjectKindSolutionItems; FullName = ""; return; }
            if (!File.Exists(path)) return;
            xml = XElement.Load(path);
            foreach (var e in xml.Descendants()) e.Name = e.Name.LocalName;
            foreach (var e in xml.Elements("PropertyGroup").Where(g => g.Attribute("Condition") == null).Elements()) Props[e.Name.LocalName] = e.Value;
            Language = path.EndsWith(".vbproj", StringComparison.OrdinalIgnoreCase) ? "VB" : path.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase) ? "CS" : null;
            if (Language != null) Kind = Language == "VB" ? PrjKind.prjKindVBProject : PrjKind.prjKindCSharpProject;
            string assembly = Prop("AssemblyName", Path.GetFileNameWithoutExtension(path)), type = Prop("OutputType", "Library");
            Props["FullPath"] = Dir + Path.DirectorySeparatorChar;
            Props["LocalPath"] = Dir + Path.DirectorySeparatorChar;
            Props["FileName"] = Path.GetFileName(path);
            Props["AssemblyName"] = assembly;
            Props["RootNamespace"] = Props["DefaultNamespace"] = Prop("RootNamespace", assembly);
            Props["OutputFileName"] = assembly + (type.EndsWith("Exe", StringComparison.OrdinalIgnoreCase) ? ".exe" : ".dll");
            Props["OutputType"] = type.Equals("WinExe", StringComparison.OrdinalIgnoreCase) ? prjOutputType.prjOutputTypeWinExe : type.Equals("Exe", StringComparison.OrdinalIgnoreCase) ? prjOutputType.prjOutputTypeExe : prjOutputType.prjOutputTypeLibrary;
            foreach (var o in new[] { "OptionStrict", "OptionExplicit", "OptionInfer" }) if (Language == "VB") Props[o] = Prop(o, o == "OptionStrict" ? "Off" : "On").Equals("On", StringComparison.OrdinalIgnoreCase) ? 1 : 0;
            var tf = Regex.Match(Prop("TargetFramework", Prop("TargetFrameworkVersion", "v4.8")), @"(\d)\.?(\d)");
            if (tf.Success) { Props["TargetFramework"] = (uint)(int.Parse(tf.Groups[1].Value) << 16 | int.Parse(tf.Groups[2].Value)); Props["TargetFrameworkMoniker"] = ".NETFramework,Version=v" + tf.Groups[1].Value + "." + tf.Groups[2].Value; }
            ReadItems();
        }

        string Prop(string name, string fallback) => Props.TryGetValue(name, out var v) && (string)v != "" ? (string)v : fallback;
        public bool IsFolder => Kind == "{2150E333-8FDC-42A3-9474-1A3956D46DE8}";
        public string Dir => Path.GetDirectoryName(FullName);
        public string Language { get; }

        void ReadItems()
        {
            string ext = Language == "VB" ? ".vb" : ".cs";
            var files = new List<(string path, string dependentUpon, string subType, string action)>();
            foreach (var e in xml.Elements("ItemGroup").Elements().Where(e => e.Attribute("Include") != null))
            {
                string include = e.Attribute("Include").Value, n = e.Name.LocalName;
                if (n == "Import") { ImportList.Add(include); continue; }
                if (n == "Reference" || n == "ProjectReference" || n == "COMReference") { RefList.Add(new ReferenceX(this, n, include, e.Element("HintPath")?.Value)); continue; }
                if (n == "Compile" || n == "None" || n == "Content" || n == "EmbeddedResource" || n == "Folder")
                    files.Add((Path.GetFullPath(Path.Combine(Dir, include.Replace('\\', '/'))), e.Element("DependentUpon")?.Value, e.Element("SubType")?.Value, n));
            }
            if (xml.Attribute("Sdk") != null)
                foreach (var f in Directory.GetFiles(Dir, "*", SearchOption.AllDirectories).Where(f => !Regex.IsMatch(f.Substring(Dir.Length), @"[\\/](bin|obj)[\\/]")).OrderBy(f => f))
                    if (!files.Any(x => x.path == f) && (f.EndsWith(ext) || f.EndsWith(".resx")))
                        files.Add((f, null, null, f.EndsWith(ext) ? "Compile" : "EmbeddedResource"));
            foreach (var f in files.Where(f => f.action != "Folder" && !f.path.Contains("*")))
            {
                string dep = f.dependentUpon ?? (Regex.IsMatch(f.path, @"\.(Designer\.(vb|cs)|resx)$") ? Regex.Replace(Path.GetFileName(f.path), @"\.(Designer\.(vb|cs)|resx)$", ext) : null);
                string depPath = dep == null ? null : Path.Combine(Path.GetDirectoryName(f.path), dep);
                ProjectItemsX owner = depPath != null && files.Any(x => x.path == depPath) ? Folder(Path.GetDirectoryName(depPath)).ItemFor(this, depPath).Children : Folder(Path.GetDirectoryName(f.path));
                var item = owner.ItemFor(this, f.path);
                item.Props["BuildAction"] = f.action == "Compile" ? prjBuildAction.prjBuildActionCompile : f.action == "EmbeddedResource" ? prjBuildAction.prjBuildActionEmbeddedResource : f.action == "Content" ? prjBuildAction.prjBuildActionContent : prjBuildAction.prjBuildActionNone;
                item.Props["SubType"] = f.subType ?? (files.Any(x => x.path == Path.ChangeExtension(f.path, ".Designer" + ext)) ? "Form" : "Code");
            }
        }

        /// <summary>The items of a folder of the project, made as needed.</summary>
        ProjectItemsX Folder(string dir)
        {
            if (dir == Dir) return Items;
            var parent = Folder(Path.GetDirectoryName(dir));
            return parent.ItemFor(this, dir, true).Children;
        }

        /// <summary>
        /// Setting Name only changes the value held here, and the project file and UniqueName stay
        /// as they are. Visual Studio renames the project.
        /// </summary>
        public string Name { get; set; }
        public string FullName { get; }
        public string FileName => FullName;
        public string Kind { get; }
        public string UniqueName => IsFolder ? Name : FullName.Substring(Solution.Dir.Length + 1);
        public DTE DTE => Solution.DTE;
        /// <summary>
        /// Always true here; in Visual Studio it is false while the project has unsaved changes.
        /// </summary>
        public bool Saved => true;
        public ProjectItems ProjectItems => Host.Wrap<ProjectItems>(Items);
        public Properties Properties => IsFolder ? null : Host.Wrap<Properties>(new PropertiesX(Props));
        public object ExtenderNames => new object[0];
        public ProjectItem ParentProjectItem => Host.Wrap<ProjectItem>(ParentItem);
        /// <summary>
        /// Solution folders, and projects other than VB or C#, get null here; in Visual Studio a
        /// solution folder's Object is its EnvDTE80.SolutionFolder.
        /// </summary>
        public object Object => Language != null ? new VSProjectX(this) : null;
        public ConfigurationManager ConfigurationManager => Language != null ? Host.Wrap<ConfigurationManager>(Configs) : null;
        public CodeModel CodeModel => Language != null ? Host.Wrap<CodeModel>(new ProjectCodeModelX(this)) : null;

        /// <summary>The properties a configuration gives (conditions on Configuration and Platform are evaluated).</summary>
        public Dictionary<string, object> ConfigProps(string config, string platform)
        {
            var d = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
            {
                ["OutputPath"] = Path.Combine("bin", config) + Path.DirectorySeparatorChar,
                ["DefineConstants"] = config == "Debug" ? "DEBUG;TRACE" : "TRACE",
            };
            foreach (var g in xml?.Elements("PropertyGroup") ?? Enumerable.Empty<XElement>())
            {
                var c = g.Attribute("Condition")?.Value;
                if (c != null)
                {
                    var m = Regex.Match(c.Replace("$(Configuration)", config).Replace("$(Platform)", platform.Replace(" ", "")), @"'([^']*)'\s*==\s*'([^']*)'");
                    if (!m.Success || !m.Groups[1].Value.Trim().Equals(m.Groups[2].Value.Trim(), StringComparison.OrdinalIgnoreCase)) continue;
                }
                foreach (var e in g.Elements()) d[e.Name.LocalName] = e.Value;
            }
            return d;
        }
    }

    [As(typeof(ProjectItems))]
    public sealed class ProjectItemsX
    {
        readonly ProjectX project;
        readonly ProjectItemX parent;
        readonly List<ProjectItemX> items = new List<ProjectItemX>();
        public ProjectItemsX(ProjectX project, ProjectItemX parent) { this.project = project; this.parent = parent; }

        public void Add(ProjectItemX item) => items.Add(item);
        public ProjectItemX ItemFor(ProjectX p, string path, bool folder = false)
        {
            var item = items.FirstOrDefault(i => i.Path == path);
            if (item == null) items.Add(item = new ProjectItemX(p, this, Path.GetFileName(path), path, folder));
            return item;
        }
        public IEnumerable<ProjectItemX> All() => items.SelectMany(i => new[] { i }.Concat(i.Children.All()));

        public int Count => items.Count;
        public ProjectItem Item(object index) =>
            Host.Wrap<ProjectItem>(index is int i ? items[i - 1] : items.FirstOrDefault(x => string.Equals(x.Name, (string)index, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("No item " + index));
        public IEnumerator GetEnumerator() => items.GetEnumerator();
        public Project ContainingProject => Host.Wrap<Project>(project);
        public object Parent => parent != null ? Host.Wrap(parent) : Host.Wrap(project);
        public string Kind => parent == null ? EnvDTE.Constants.vsProjectItemKindPhysicalFolder : parent.Kind;
        public DTE DTE => project.DTE;
    }

    /// <summary>A file, folder or nested project in a project.</summary>
    [As(typeof(ProjectItem))]
    public sealed class ProjectItemX
    {
        public readonly ProjectX Project;
        readonly ProjectItemsX collection;
        public readonly ProjectItemsX Children;
        public readonly string Path;
        public ProjectX SubProjectX;
        public readonly Dictionary<string, object> Props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        readonly bool folder;

        public ProjectItemX(ProjectX project, ProjectItemsX collection, string name, string path, bool folder = false)
        {
            Project = project; this.collection = collection; Name = name; Path = path; this.folder = folder;
            Children = new ProjectItemsX(project, this);
            if (path == null) return;
            Props["FullPath"] = Props["LocalPath"] = folder ? path + System.IO.Path.DirectorySeparatorChar : path;
            Props["FileName"] = name;
            Props["URL"] = "file:///" + path;
            if (folder || !File.Exists(path)) return;
            var info = new FileInfo(path);
            Props["Extension"] = info.Extension;
            Props["Filesize"] = (int)info.Length;
            Props["DateCreated"] = info.CreationTime.ToString();
            Props["DateModified"] = info.LastWriteTime.ToString();
            Props["CustomTool"] = Props["CustomToolNamespace"] = Props["CustomToolOutput"] = "";
            Props["IsCustomToolOutput"] = Props["IsLink"] = false;
            Props["IsDependentFile"] = collection.Parent is ProjectItem;
        }

        /// <summary>
        /// Setting Name only changes the text held here, and the file on disk and Path stay the
        /// same. Visual Studio renames the item's file.
        /// </summary>
        public string Name { get; set; }
        public string Kind => SubProjectX != null ? EnvDTE.Constants.vsProjectItemKindSubProject : folder ? EnvDTE.Constants.vsProjectItemKindPhysicalFolder : EnvDTE.Constants.vsProjectItemKindPhysicalFile;
        public short FileCount => 1;
        /// <summary>
        /// The index is ignored and Path is returned; in Visual Studio the index picks one of the
        /// item's files.
        /// </summary>
        public string FileNames(short index) => Path;
        public DTE DTE => Project.DTE;
        public Project ContainingProject => Host.Wrap<Project>(Project);
        public Project SubProject => Host.Wrap<Project>(SubProjectX);
        /// <summary>A solution folder's project; a file's VSProjectItem is never read by the add-in.</summary>
        public object Object => Host.Wrap(SubProjectX);
        public ProjectItems Collection => Host.Wrap<ProjectItems>(collection);
        public ProjectItems ProjectItems => Host.Wrap<ProjectItems>(Children);
        public Properties Properties => Host.Wrap<Properties>(new PropertiesX(Props));
        public DocumentX Doc => Project.Solution.Dte.DocumentList.FirstOrDefault(d => d.FullName == Path);
        public Document Document => Host.Wrap<Document>(Doc);
        public bool Saved => Doc == null || Doc.Saved;
        public bool IsOpen(string viewKind = EnvDTE.Constants.vsViewKindAny) => Doc?.WindowList.Any(w => w.Fits(viewKind)) == true;
        public Window Open(string viewKind = EnvDTE.Constants.vsViewKindPrimary) => Project.Solution.Dte.OpenIn(Path, viewKind, this);
        public FileCodeModel FileCodeModel =>
            Project.Language != null && (Path.EndsWith(".vb") || Path.EndsWith(".cs")) ? Host.Wrap<FileCodeModel>(CodeModelX.For(this)) : null;
        public void Save(string fileName = "") => Doc?.Save(fileName);
    }

    /// <summary>Project.Object of a VB or C# project.</summary>
    [As(typeof(VSProject))]
    public sealed class VSProjectX
    {
        readonly ProjectX project;
        public VSProjectX(ProjectX project) { this.project = project; }
        public Project Project => Host.Wrap<Project>(project);
        public References References => Host.Wrap<References>(new ReferencesX(project));
        public Imports Imports => Host.Wrap<Imports>(new ImportsX(project));
        public ProjectItem WebReferencesFolder => null;
        public DTE DTE => project.DTE;
    }

    [As(typeof(References))]
    public sealed class ReferencesX
    {
        readonly ProjectX project;
        public ReferencesX(ProjectX project) { this.project = project; }
        public int Count => project.RefList.Count;
        public Reference Item(object index) => Host.Wrap<Reference>(index is int i ? project.RefList[i - 1] : project.RefList.First(r => r.Name == (string)index));
        public IEnumerator GetEnumerator() => project.RefList.GetEnumerator();
        public Project ContainingProject => Host.Wrap<Project>(project);
    }

    [As(typeof(Imports))]
    public sealed class ImportsX
    {
        readonly ProjectX project;
        public ImportsX(ProjectX project) { this.project = project; }
        public int Count => project.ImportList.Count;
        public string Item(int index) => project.ImportList[index - 1];
        public IEnumerator GetEnumerator() => project.ImportList.GetEnumerator();
        public Project ContainingProject => Host.Wrap<Project>(project);
    }

    /// <summary>A reference of a project: an assembly (found beside the runtime or by its hint path) or another project.</summary>
    [As(typeof(Reference))]
    public sealed class ReferenceX
    {
        readonly ProjectX project;
        readonly string include, kind;
        readonly AssemblyName assembly;

        public ReferenceX(ProjectX project, string kind, string include, string hintPath)
        {
            this.project = project; this.kind = kind; this.include = include;
            var a = new AssemblyName(kind == "ProjectReference" ? System.IO.Path.GetFileNameWithoutExtension(include.Replace('\\', '/')) : include);
            var candidates = new[] { hintPath == null ? null : System.IO.Path.Combine(project.Dir, hintPath.Replace('\\', '/')), System.IO.Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), a.Name + ".dll") };
            Path = candidates.FirstOrDefault(File.Exists) ?? "";
            if (kind == "ProjectReference") Path = SourceX?.FullName ?? "";
            try { assembly = kind == "Reference" && Path != "" ? AssemblyName.GetAssemblyName(Path) : a; } catch (BadImageFormatException) { assembly = a; }
        }

        ProjectX SourceX => kind != "ProjectReference" ? null
            : project.Solution.AllProjects.FirstOrDefault(p => p.FullName == System.IO.Path.GetFullPath(System.IO.Path.Combine(project.Dir, include.Replace('\\', '/'))));
        Version V => assembly.Version ?? new Version(0, 0, 0, 0);

        public string Name => SourceX?.Name ?? assembly.Name;
        public string Path { get; }
        public string Identity => kind == "ProjectReference" ? Name : assembly.Name;
        public string Description => Name;
        public string Culture => assembly.CultureName ?? "";
        public string Version => V.ToString();
        public int MajorVersion => V.Major;
        public int MinorVersion => V.Minor;
        public int BuildNumber => Math.Max(0, V.Build);
        public int RevisionNumber => Math.Max(0, V.Revision);
        public string PublicKeyToken => string.Concat((assembly.GetPublicKeyToken() ?? new byte[0]).Select(b => b.ToString("X2")));
        /// <summary>
        /// Derived from the reference's kind or whether its path lies inside the project folder.
        /// Visual Studio reports the reference's copy-local setting from the project file.
        /// </summary>
        public bool CopyLocal => kind == "ProjectReference" || Path.StartsWith(project.Dir);
        public prjReferenceType Type => kind == "COMReference" ? prjReferenceType.prjReferenceTypeActiveX : prjReferenceType.prjReferenceTypeAssembly;
        public Project SourceProject => Host.Wrap<Project>(SourceX);
        public Project ContainingProject => Host.Wrap<Project>(project);
    }

    [As(typeof(ConfigurationManager))]
    public sealed class ConfigurationManagerX
    {
        readonly ProjectX project;
        public ConfigurationManagerX(ProjectX project) { this.project = project; }
        IEnumerable<string[]> Pairs => project.Solution.ConfigNames.Select(n => n.Split('|'));
        public object ConfigurationRowNames => Pairs.Select(p => (object)p[0]).Distinct().ToArray();
        public object PlatformNames => Pairs.Select(p => (object)p[1]).Distinct().ToArray();
        public int Count => Pairs.Count();
        /// <summary>
        /// The project's active configuration here has the same name and platform as the active
        /// solution configuration. Visual Studio maps each solution configuration to a project
        /// configuration that may have another name or platform.
        /// </summary>
        public Configuration ActiveConfiguration => Item(project.Solution.SolutionBuildX.Active.Name, project.Solution.SolutionBuildX.Active.PlatformName);
        public Configuration Item(object index, string platform = "") =>
            Host.Wrap<Configuration>(new ConfigurationX(project, index is int i ? Pairs.ElementAt(i - 1)[0] : (string)index, index is int j ? Pairs.ElementAt(j - 1)[1] : platform == "" ? "Any CPU" : platform));
        public IEnumerator GetEnumerator() => Pairs.Select(p => Host.Wrap(new ConfigurationX(project, p[0], p[1]))).ToList().GetEnumerator();
    }

    [As(typeof(Configuration))]
    public sealed class ConfigurationX
    {
        readonly ProjectX project;
        public ConfigurationX(ProjectX project, string name, string platform) { this.project = project; ConfigurationName = name; PlatformName = platform; }
        public string ConfigurationName { get; }
        public string PlatformName { get; }
        /// <summary>
        /// Always true here; in Visual Studio it follows whether the configuration is set to build
        /// in the solution.
        /// </summary>
        public bool IsBuildable => true;
        public object Owner => Host.Wrap(project);
        public Properties Properties => Host.Wrap<Properties>(new PropertiesX(project.ConfigProps(ConfigurationName, PlatformName)));
    }

    /// <summary>Builds the solution with the machine's own tools (dotnet build), as Build.BuildSolution does.</summary>
    [As(typeof(SolutionBuild))]
    public sealed class SolutionBuildX
    {
        readonly SolutionX solution;
        public string ActiveName = "Debug|Any CPU";
        volatile int state = (int)vsBuildState.vsBuildStateNotStarted;
        public SolutionBuildX(SolutionX solution) { this.solution = solution; }

        public vsBuildState BuildState => (vsBuildState)state;
        public int LastBuildInfo { get; private set; }
        public SolutionConfigurationX Active => new SolutionConfigurationX(ActiveName);
        public SolutionConfiguration ActiveConfiguration => Host.Wrap<SolutionConfiguration>(Active);
        public SolutionConfigurations SolutionConfigurations => Host.Wrap<SolutionConfigurations>(new SolutionConfigurationsX(solution.ConfigNames));

        public void Build(bool waitForBuildToFinish = false)
        {
            state = (int)vsBuildState.vsBuildStateInProgress;
            solution.Dte.EventsX.Build.RaiseBegin();
            var failed = new HashSet<string>();
            // Only the configuration name goes to dotnet build and the active platform is not
            // passed, while Visual Studio builds the active configuration and platform together.
            var p = new System.Diagnostics.Process { StartInfo = new ProcessStartInfo("dotnet", $"build \"{solution.FullName}\" -nologo -c \"{Active.Name}\"") { UseShellExecute = false, RedirectStandardOutput = true }, EnableRaisingEvents = true };
            p.OutputDataReceived += (s, e) =>
            {
                if (e.Data == null) return;
                Console.WriteLine(e.Data);
                var m = Regex.Match(e.Data, @": error [^\[]*\[([^\]]+)\]");
                if (m.Success) lock (failed) failed.Add(m.Groups[1].Value);
            };
            // On exit only LastBuildInfo, the status text and the state change, and no build-done
            // event is raised. Visual Studio raises BuildEvents.OnBuildDone when a build ends.
            p.Exited += (s, e) =>
            {
                LastBuildInfo = p.ExitCode == 0 ? 0 : Math.Max(1, failed.Count);
                solution.Dte.StatusText = LastBuildInfo == 0 ? "Build succeeded" : "Build failed";
                state = (int)vsBuildState.vsBuildStateDone;
            };
            solution.Dte.StatusText = "Build started...";
            p.Start();
            p.BeginOutputReadLine();
            if (waitForBuildToFinish) p.WaitForExit();
        }
    }

    [As(typeof(SolutionConfigurations))]
    public sealed class SolutionConfigurationsX
    {
        readonly List<SolutionConfigurationX> items;
        public SolutionConfigurationsX(IEnumerable<string> names) { items = names.Select(n => new SolutionConfigurationX(n)).GroupBy(c => c.Name).Select(g => g.First()).ToList(); }
        public int Count => items.Count;
        public SolutionConfiguration Item(object index) => Host.Wrap<SolutionConfiguration>(index is int i ? items[i - 1] : items.First(c => c.Name == (string)index));
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    [As(typeof(SolutionConfiguration), typeof(EnvDTE80.SolutionConfiguration2))]
    public sealed class SolutionConfigurationX
    {
        public SolutionConfigurationX(string nameAndPlatform) { var p = nameAndPlatform.Split('|'); Name = p[0]; PlatformName = p.Length > 1 ? p[1] : "Any CPU"; }
        public string Name { get; }
        public string PlatformName { get; }
    }
}
