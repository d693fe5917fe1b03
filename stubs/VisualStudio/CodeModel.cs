// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using EnvDTE;
using EnvDTE80;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Text;
using CS = Microsoft.CodeAnalysis.CSharp;
using VB = Microsoft.CodeAnalysis.VisualBasic;

namespace VisualStudio
{
    /// <summary>The code model of a VB or C# file, computed by Roslyn from the file's current text.</summary>
    [As(typeof(FileCodeModel2), typeof(FileCodeModel))]
    public sealed class CodeModelX
    {
        static readonly ConditionalWeakTable<ProjectItemX, CodeModelX> models = new ConditionalWeakTable<ProjectItemX, CodeModelX>();
        static readonly Dictionary<string, vsCMElement> kinds = new Dictionary<string, vsCMElement>
        {
            ["NamespaceBlock"] = vsCMElement.vsCMElementNamespace, ["NamespaceDeclaration"] = vsCMElement.vsCMElementNamespace, ["FileScopedNamespaceDeclaration"] = vsCMElement.vsCMElementNamespace,
            ["ClassBlock"] = vsCMElement.vsCMElementClass, ["ClassDeclaration"] = vsCMElement.vsCMElementClass, ["RecordDeclaration"] = vsCMElement.vsCMElementClass,
            ["ModuleBlock"] = vsCMElement.vsCMElementModule, ["StructureBlock"] = vsCMElement.vsCMElementStruct, ["StructDeclaration"] = vsCMElement.vsCMElementStruct,
            ["InterfaceBlock"] = vsCMElement.vsCMElementInterface, ["InterfaceDeclaration"] = vsCMElement.vsCMElementInterface,
            ["EnumBlock"] = vsCMElement.vsCMElementEnum, ["EnumDeclaration"] = vsCMElement.vsCMElementEnum,
            ["EnumMemberDeclaration"] = vsCMElement.vsCMElementVariable, ["FieldDeclaration"] = vsCMElement.vsCMElementVariable,
            ["MethodBlock"] = vsCMElement.vsCMElementFunction, ["ConstructorBlock"] = vsCMElement.vsCMElementFunction, ["OperatorBlock"] = vsCMElement.vsCMElementFunction,
            ["MethodStatement"] = vsCMElement.vsCMElementFunction, ["DeclareStatement"] = vsCMElement.vsCMElementDeclareDecl, ["MethodDeclaration"] = vsCMElement.vsCMElementFunction,
            ["ConstructorDeclaration"] = vsCMElement.vsCMElementFunction, ["DestructorDeclaration"] = vsCMElement.vsCMElementFunction,
            ["OperatorDeclaration"] = vsCMElement.vsCMElementFunction, ["ConversionOperatorDeclaration"] = vsCMElement.vsCMElementFunction,
            ["PropertyBlock"] = vsCMElement.vsCMElementProperty, ["PropertyStatement"] = vsCMElement.vsCMElementProperty,
            ["PropertyDeclaration"] = vsCMElement.vsCMElementProperty, ["IndexerDeclaration"] = vsCMElement.vsCMElementProperty,
            ["EventBlock"] = vsCMElement.vsCMElementEvent, ["EventStatement"] = vsCMElement.vsCMElementEvent, ["EventDeclaration"] = vsCMElement.vsCMElementEvent, ["EventFieldDeclaration"] = vsCMElement.vsCMElementEvent,
            ["DelegateStatement"] = vsCMElement.vsCMElementDelegate, ["DelegateDeclaration"] = vsCMElement.vsCMElementDelegate,
            ["ImportsStatement"] = vsCMElement.vsCMElementImportStmt, ["UsingDirective"] = vsCMElement.vsCMElementImportStmt, ["OptionStatement"] = vsCMElement.vsCMElementOptionStmt,
            ["Attribute"] = vsCMElement.vsCMElementAttribute, ["Parameter"] = vsCMElement.vsCMElementParameter,
        };

        public readonly ProjectItemX Item;
        public readonly bool IsVB;
        int version = -1;
        List<ElementX> top;
        SyntaxNode root;
        public TextDocumentX Doc => Item.Project.Solution.Dte.Open(Item.Path, Item).Text;

        CodeModelX(ProjectItemX item) { Item = item; IsVB = item.Path.EndsWith(".vb", StringComparison.OrdinalIgnoreCase); }
        public static CodeModelX For(ProjectItemX item) => models.GetValue(item, i => new CodeModelX(i));

        /// <summary>The top elements, parsed again whenever the text has changed.</summary>
        public List<ElementX> Top
        {
            get
            {
                var buffer = Doc.Buffer;
                if (version == buffer.Version) return top;
                version = buffer.Version;
                root = IsVB ? VB.VisualBasicSyntaxTree.ParseText(buffer.Text).GetRoot() : CS.CSharpSyntaxTree.ParseText(buffer.Text).GetRoot();
                return top = Elements(root, null).ToList();
            }
        }

        /// <summary>A point that follows the edits from the start of a node of the current parse of a loaded document, else null.</summary>
        public EditPointX Anchor(SyntaxNode n) => root != null && n.SyntaxTree == root.SyntaxTree && Item.Project.Solution.Dte.DocumentList.Any(d => d.FullName == System.IO.Path.GetFullPath(Item.Path)) ? new EditPointX(Doc, n.SpanStart) : null;

        /// <summary>The syntax of the text as it is now while the document is loaded, else null.</summary>
        public SyntaxNode Root => Item.Project.Solution.Dte.DocumentList.Any(d => d.FullName == System.IO.Path.GetFullPath(Item.Path)) && Top != null ? root : null;

        DateTime savedTime;
        List<ElementX> saved;
        /// <summary>Every element of the file as saved, parsed again only when the file has changed on disk.</summary>
        public List<ElementX> Saved
        {
            get
            {
                var time = System.IO.File.GetLastWriteTimeUtc(Item.Path);
                if (saved != null && time == savedTime) return saved;
                savedTime = time;
                var text = System.IO.File.ReadAllText(Item.Path);
                return saved = All(Elements(IsVB ? VB.VisualBasicSyntaxTree.ParseText(text).GetRoot() : CS.CSharpSyntaxTree.ParseText(text).GetRoot(), null)).ToList();
            }
        }

        public IEnumerable<ElementX> Elements(SyntaxNode owner, ElementX parent)
        {
            foreach (var n in owner.ChildNodes())
            {
                var name = n.GetType().Name.Replace("Syntax", "");
                if (name == "AttributeList" || name == "AttributesStatement") { foreach (var a in n.DescendantNodes().Where(x => x.GetType().Name == "AttributeSyntax")) yield return new AttrX(this, a, parent); continue; }
                if (!kinds.TryGetValue(name, out var kind)) continue;
                if (name.EndsWith("FieldDeclaration"))
                    foreach (var id in n.DescendantNodes().Where(x => x is CS.Syntax.VariableDeclaratorSyntax || x is VB.Syntax.ModifiedIdentifierSyntax && x.Parent is VB.Syntax.VariableDeclaratorSyntax))
                        yield return Make(kind, n, parent, id.GetFirstToken());
                else yield return Make(kind, n, parent, null);
            }
        }

        ElementX Make(vsCMElement kind, SyntaxNode n, ElementX parent, SyntaxToken? name)
        {
            switch (kind)
            {
                case vsCMElement.vsCMElementClass: case vsCMElement.vsCMElementModule: return new ClassX(this, kind, n, parent);
                case vsCMElement.vsCMElementStruct: return new StructX(this, kind, n, parent);
                case vsCMElement.vsCMElementInterface: return new InterfaceX(this, kind, n, parent);
                case vsCMElement.vsCMElementEnum: return new EnumX(this, kind, n, parent);
                case vsCMElement.vsCMElementNamespace: return new NamespaceX(this, kind, n, parent);
                case vsCMElement.vsCMElementFunction: case vsCMElement.vsCMElementDeclareDecl: return new FunctionX(this, kind, n, parent);
                case vsCMElement.vsCMElementProperty: return new PropertyX2(this, kind, n, parent);
                case vsCMElement.vsCMElementVariable: return new VariableX(this, kind, n, parent, name);
                case vsCMElement.vsCMElementEvent: return new EventX(this, kind, n, parent, name);
                case vsCMElement.vsCMElementDelegate: return new DelegateX(this, kind, n, parent);
                case vsCMElement.vsCMElementImportStmt: return new ImportX(this, kind, n, parent);
                default: return new ElementX(this, kind, n, parent);
            }
        }

        /// <summary>
        /// Only reading members are given here. Visual Studio's FileCodeModel also has Add… and
        /// Remove methods that change the file's text, and this stub has none of them.
        /// </summary>
        public string Language => IsVB ? CodeModelLanguageConstants.vsCMLanguageVB : CodeModelLanguageConstants.vsCMLanguageCSharp;
        public ProjectItem Parent => Host.Wrap<ProjectItem>(Item);
        public DTE DTE => Item.DTE;
        public CodeElements CodeElements => Host.Wrap<CodeElements>(new CodeElementsX(Top, this));

        public IEnumerable<ElementX> All(IEnumerable<ElementX> items) => items.SelectMany(e => new[] { e }.Concat(All(e.Kids)));

        /// <summary>The innermost element of the kind that holds the point; none throws, as in Visual Studio.</summary>
        public CodeElement CodeElementFromPoint(object point, vsCMElement scope)
        {
            int o = ((EditPointX)Host.Unwrap(point)).Offset;
            return Host.Wrap<CodeElement>(All(Top).Where(e => e.Kind == scope && e.Node.SpanStart <= o && o <= e.Node.Span.End).OrderBy(e => e.Node.Span.Length).FirstOrDefault()
                ?? throw new ArgumentException("No code element of kind " + scope + " at the point."));
        }

        /// <summary>The nesting depth of each line's first token, for SmartFormat; null for other languages.</summary>
        public static Dictionary<int, int> Depths(string text, string language)
        {
            if (language != "Basic" && language != "CSharp") return null;
            var tree = language == "Basic" ? VB.VisualBasicSyntaxTree.ParseText(text) : CS.CSharpSyntaxTree.ParseText(text);
            var depths = new Dictionary<int, int>();
            foreach (var token in tree.GetRoot().DescendantTokens())
            {
                int line = tree.GetLineSpan(token.Span).StartLinePosition.Line + 1;
                if (depths.ContainsKey(line) || token.Span.IsEmpty) continue;
                depths[line] = token.Parent.AncestorsAndSelf().Count(n => language == "Basic" ? VbIndents(n, token) : CsIndents(n, token));
                // Comment lines above a token are indented as the token's line.
                foreach (var trivia in token.LeadingTrivia.Where(x => x.ToString().Trim() != ""))
                    for (int l = tree.GetLineSpan(trivia.Span).StartLinePosition.Line + 1; l <= tree.GetLineSpan(trivia.Span).EndLinePosition.Line + 1; l++)
                        if (!depths.ContainsKey(l)) depths[l] = depths[line];
            }
            return depths;
        }

        // A C# node indents what lies strictly between its braces, a switch section its statements.
        static bool CsIndents(SyntaxNode n, SyntaxToken t)
        {
            var braces = n.ChildTokens().Where(x => x.IsKind(CS.SyntaxKind.OpenBraceToken) || x.IsKind(CS.SyntaxKind.CloseBraceToken)).ToList();
            return braces.Count == 2 && t.SpanStart > braces[0].SpanStart && t.SpanStart < braces[1].SpanStart
                || n is CS.Syntax.SwitchSectionSyntax s && s.Statements.Any(x => x.Span.Contains(t.SpanStart))
                || n is CS.Syntax.StatementSyntax && !(n is CS.Syntax.BlockSyntax) && n.Parent is CS.Syntax.StatementSyntax && !(n.Parent is CS.Syntax.BlockSyntax) && !(n is CS.Syntax.IfStatementSyntax && n.Parent is CS.Syntax.ElseClauseSyntax);
        }

        // A VB block indents what lies between its first and last statement, except the parts (Else, Catch…) of a block.
        static bool VbIndents(SyntaxNode n, SyntaxToken t)
        {
            var name = n.GetType().Name;
            if (!name.EndsWith("BlockSyntax") || n.ChildNodes().Count() < 2) return false;
            var first = n.ChildNodes().First();
            var last = n.ChildNodes().Last();
            if (first.Span.Contains(t.SpanStart)) return false;
            if (last.Span.Contains(t.SpanStart) && last.GetType().Name.StartsWith("End")) return false;
            bool part = name.StartsWith("Else") || name.StartsWith("Catch") || name.StartsWith("Finally") || name.StartsWith("Case");
            return part || !n.ChildNodes().Any(c => c.Span.Contains(t.SpanStart) && System.Text.RegularExpressions.Regex.IsMatch(c.GetType().Name, "^(Else|ElseIf|Catch|Finally)Block"));
        }
    }

    /// <summary>
    /// Gives only the language, parent project and DTE. Visual Studio's CodeModel also lists the
    /// project's code elements and has Add… methods, and this stub has none of them.
    /// </summary>
    [As(typeof(CodeModel))]
    public sealed class ProjectCodeModelX
    {
        readonly ProjectX project;
        public ProjectCodeModelX(ProjectX project) { this.project = project; }
        public string Language => project.Language == "VB" ? CodeModelLanguageConstants.vsCMLanguageVB : CodeModelLanguageConstants.vsCMLanguageCSharp;
        public Project Parent => Host.Wrap<Project>(project);
        public DTE DTE => project.DTE;
    }

    [As(typeof(CodeElements))]
    public sealed class CodeElementsX
    {
        readonly List<object> items;
        readonly object parent;
        public CodeElementsX(IEnumerable<object> items, object parent) { this.items = items.ToList(); this.parent = parent; }
        public int Count => items.Count;
        public object Parent => Host.Wrap(parent);
        public CodeElement Item(object index) =>
            Host.Wrap<CodeElement>(index is int i ? items[i - 1] : items.FirstOrDefault(e => ((e as ElementX)?.Name ?? ((RefTypeX)e).Name) == (string)index) ?? throw new ArgumentException("No element " + index));
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>A code element over its syntax node: kind, name, access, attributes and its points by part.</summary>
    [As(typeof(CodeElement2), typeof(CodeElement))]
    public class ElementX
    {
        public readonly CodeModelX Model;
        readonly SyntaxNode parsed;
        readonly SyntaxToken? parsedName;
        public readonly ElementX ParentElement;
        List<ElementX> kids;

        public ElementX(CodeModelX model, vsCMElement kind, SyntaxNode node, ElementX parent, SyntaxToken? name = null)
        {
            Model = model; Kind = kind; parsed = node; ParentElement = parent; parsedName = name; anchor = model.Anchor(node);
        }
        readonly EditPointX anchor;

        /// <summary>
        /// As in Visual Studio, an element follows later edits of the text: its node is found again at the same
        /// place in the tree of the text as it is now (the one it was parsed from when the tree's shape changed).
        /// </summary>
        public SyntaxNode Node
        {
            get
            {
                var node = Model.Root;
                if (node == null || node.SyntaxTree == parsed.SyntaxTree) return parsed;
                // Found by where its start moved with the edits; else (its own text was replaced) by its place in the tree.
                var moved = anchor == null ? null : node.FindToken(anchor.Offset).Parent?.AncestorsAndSelf().FirstOrDefault(a => a.SpanStart == anchor.Offset && a.RawKind == parsed.RawKind);
                if (moved != null) return moved;
                foreach (var n in parsed.AncestorsAndSelf().Reverse().Skip(1))
                    if ((node = node.ChildNodes().ElementAtOrDefault(n.Parent.ChildNodes().ToList().IndexOf(n))) == null) return parsed;
                return node.RawKind == parsed.RawKind ? node : parsed;
            }
        }

        protected SyntaxToken? NameToken
        {
            get
            {
                if (!(parsedName is SyntaxToken t)) return null;
                var node = Node;
                return node == parsed ? t : node.FindToken(node.SpanStart + t.SpanStart - parsed.SpanStart);
            }
        }

        /// <summary>The statement that opens a VB block (or the node itself).</summary>
        protected SyntaxNode Head => Model.IsVB && Node.GetType().Name.EndsWith("BlockSyntax") ? Node.ChildNodes().First() : Node;
        protected T Get<T>(SyntaxNode n, string property) where T : class => n.GetType().GetProperty(property)?.GetValue(n) as T;
        protected object GetValue(SyntaxNode n, string property) => n.GetType().GetProperty(property)?.GetValue(n);
        IEnumerable<SyntaxNode> AttributeNodes => (GetValue(Head, "AttributeLists") as IEnumerable)?.Cast<SyntaxNode>() ?? Enumerable.Empty<SyntaxNode>();
        protected IEnumerable<string> Modifiers => (GetValue(Head, "Modifiers") is SyntaxTokenList l ? l : default).Select(t => t.ValueText.ToLowerInvariant());
        protected bool Has(params string[] words) => Modifiers.Any(words.Contains);
        public List<ElementX> Kids => kids ?? (kids = Model.Elements(Model.IsVB || !(Node is CS.Syntax.BaseNamespaceDeclarationSyntax || Node is CS.Syntax.BaseTypeDeclarationSyntax) ? Node : Node, this)
            .Where(e => !(e is AttrX) && IsContainer).Concat(Accessors).ToList());
        // A property's or custom event's children are its accessors, named as it.
        IEnumerable<ElementX> Accessors => Kind != vsCMElement.vsCMElementProperty && Kind != vsCMElement.vsCMElementEvent ? Enumerable.Empty<ElementX>()
            : Node.ChildNodes().SelectMany(n => n is CS.Syntax.AccessorListSyntax ? n.ChildNodes() : new[] { n }).Where(n => n is VB.Syntax.AccessorBlockSyntax || n is CS.Syntax.AccessorDeclarationSyntax)
                .Select(n => new FunctionX(Model, vsCMElement.vsCMElementFunction, n, this, NameToken ?? GetValue(Head, "Identifier") as SyntaxToken? ?? GetValue(Head, "ThisKeyword") as SyntaxToken?));
        bool IsContainer => Kind == vsCMElement.vsCMElementNamespace || IsCodeType;

        public vsCMElement Kind { get; }
        public virtual string Name
        {
            get
            {
                if (NameToken is SyntaxToken t) return t.ValueText;
                var id = GetValue(Head, "Identifier");
                if (id is SyntaxToken token) return token.ValueText;
                // As in Visual Studio, a C# indexer is named "this" and a conversion operator "implicit operator int".
                if (Head is CS.Syntax.IndexerDeclarationSyntax) return "this";
                if (Head is CS.Syntax.ConversionOperatorDeclarationSyntax c) return c.ImplicitOrExplicitKeyword.ValueText + " operator " + c.Type;
                var name = Get<SyntaxNode>(Head, "Name") ?? Get<SyntaxNode>(Head, "Type");
                if (name != null) return name.ToString();
                if (Head is VB.Syntax.SubNewStatementSyntax) return "New";
                return (GetValue(Head, "OperatorToken") as SyntaxToken?)?.ValueText ?? Head.ToString();
            }
        }
        // As in Visual Studio, a VB project's root namespace heads the full names of its top-level elements,
        // and a generic type's parameters (<T>, (Of T)) those of its members.
        public string FullName => ParentElement == null ? (Model.IsVB && Kind != vsCMElement.vsCMElementImportStmt && Model.Item.Project.Props.TryGetValue("RootNamespace", out var ns) && ns as string != "" ? ns + "." : "") + Name
            : ParentElement.FullName + (ParentElement.IsCodeType ? Get<SyntaxNode>(ParentElement.Head, "TypeParameterList")?.ToString() : "") + "." + Name;
        public bool IsCodeType => Kind == vsCMElement.vsCMElementClass || Kind == vsCMElement.vsCMElementModule || Kind == vsCMElement.vsCMElementStruct
            || Kind == vsCMElement.vsCMElementInterface || Kind == vsCMElement.vsCMElementEnum || Kind == vsCMElement.vsCMElementDelegate;
        public vsCMInfoLocation InfoLocation => vsCMInfoLocation.vsCMInfoLocationProject;
        public string Language => Model.Language;
        public DTE DTE => Model.DTE;
        public ProjectItem ProjectItem => Host.Wrap<ProjectItem>(Model.Item);
        public object Parent => ParentElement != null ? Host.Wrap(ParentElement) : Host.Wrap(Model);
        public CodeElements Collection => Host.Wrap<CodeElements>(new CodeElementsX(ParentElement?.Kids ?? Model.Top, Parent));
        public CodeElements Children => Host.Wrap<CodeElements>(new CodeElementsX(Kids, this));
        public CodeElements Members => Children;
        public CodeElements Attributes => Host.Wrap<CodeElements>(new CodeElementsX(AttributeNodes.SelectMany(l => l.ChildNodes().Where(a => a.GetType().Name == "AttributeSyntax")).Select(a => new AttrX(Model, a, this)), this));
        public TextPoint StartPoint => GetStartPoint();
        public TextPoint EndPoint => GetEndPoint();

        public vsCMAccess Access
        {
            get
            {
                var m = Modifiers.ToList();
                var access = m.Contains("protected") && (m.Contains("friend") || m.Contains("internal")) ? vsCMAccess.vsCMAccessProjectOrProtected
                    : m.Contains("public") ? vsCMAccess.vsCMAccessPublic : m.Contains("private") ? vsCMAccess.vsCMAccessPrivate
                    : m.Contains("friend") || m.Contains("internal") ? vsCMAccess.vsCMAccessProject : m.Contains("protected") ? vsCMAccess.vsCMAccessProtected
                    // As in Visual Studio, a part of a partial type without an access word has the type's access, from the part that declares one.
                    : this is TypeElementX type && Has("partial") && type.AllParts.FirstOrDefault(p => p.Modifiers.Any(new[] { "public", "private", "protected", "friend", "internal" }.Contains)) is ElementX part ? part.Access
                    : ParentElement == null || ParentElement.Kind == vsCMElement.vsCMElementNamespace ? vsCMAccess.vsCMAccessProject
                    : ParentElement.Kind == vsCMElement.vsCMElementInterface || ParentElement.Kind == vsCMElement.vsCMElementEnum ? vsCMAccess.vsCMAccessPublic
                    : ParentElement.Kind == vsCMElement.vsCMElementProperty || ParentElement.Kind == vsCMElement.vsCMElementEvent ? ParentElement.Access // an accessor without a modifier
                    : Model.IsVB && (Kind != vsCMElement.vsCMElementVariable || ParentElement.Kind == vsCMElement.vsCMElementStruct) ? vsCMAccess.vsCMAccessPublic : vsCMAccess.vsCMAccessPrivate;
                return m.Contains("withevents") ? access | vsCMAccess.vsCMAccessWithEvents : access;
            }
        }

        public bool IsShared => Has("shared", "static") || ParentElement?.Kind == vsCMElement.vsCMElementModule;
        public bool IsGeneric => Get<SyntaxNode>(Head, "TypeParameterList") != null;
        public bool IsOverloaded => !(ParentElement is MemberX) && ((ParentElement as TypeElementX)?.AllParts.SelectMany(p => p.Kids) ?? ParentElement?.Kids ?? Model.Top).Count(e => e.Name == Name) > 1;
        public CodeElements Parameters
        {
            get
            {
                // An accessor's parameters are its property's, followed by its own.
                var heads = ParentElement?.Kind == vsCMElement.vsCMElementProperty ? new[] { ParentElement.Head, Head } : new[] { Head };
                var ps = heads.SelectMany(h => Get<SyntaxNode>(h, "ParameterList")?.ChildNodes() ?? Enumerable.Empty<SyntaxNode>()).Where(x => x.GetType().Name == "ParameterSyntax").Select(x => new ParamX(Model, x, this));
                return Host.Wrap<CodeElements>(new CodeElementsX(ps, this));
            }
        }
        public string DocComment
        {
            get
            {
                var lines = Node.GetLeadingTrivia().Where(t => t.HasStructure && t.GetStructure().GetType().Name.Contains("DocumentationComment") || t.ToFullString().TrimStart().StartsWith("'''"))
                    .SelectMany(t => t.ToFullString().Split('\n').Select(l => t.IsKind(CS.SyntaxKind.MultiLineDocumentationCommentTrivia) ? System.Text.RegularExpressions.Regex.Replace(l.Trim(), @"^/?\*+|\*/$", "") : l))
                    .Select(l => l.Trim().TrimStart('\'', '/').Trim()).Where(l => l != "");
                return lines.Any() ? "<doc>\r\n" + string.Join("\r\n", lines) + "\r\n</doc>" : "";
            }
        }

        public TextPoint GetStartPoint(vsCMPart part = vsCMPart.vsCMPartWholeWithAttributes) => Point(Span(part).Start);
        public TextPoint GetEndPoint(vsCMPart part = vsCMPart.vsCMPartWholeWithAttributes) => Point(Span(part).End);
        TextPoint Point(int offset) => Host.Wrap<TextPoint>(new EditPointX(Model.Doc, offset));

        /// <summary>Where a part of the element lies in the text.</summary>
        TextSpan Span(vsCMPart part)
        {
            var text = Model.Doc.Buffer.Text;
            int whole = Node.SpanStart, end = Node.Span.End;
            var attrs = AttributeNodes.ToList();
            int afterAttrs = attrs.Count > 0 ? Node.FindToken(attrs.Last().Span.End).GetNextToken().SpanStart : whole;
            var head = Head;
            int headEnd = head != Node ? head.Span.End : HeaderEnd();
            (int start, int stop)? body = Body(text);
            switch (part)
            {
                case vsCMPart.vsCMPartName:
                    var n = NameToken ?? (GetValue(head, "Identifier") as SyntaxToken?);
                    return n is SyntaxToken t && t.RawKind != 0 ? t.Span : TextSpan.FromBounds(afterAttrs, headEnd);
                case vsCMPart.vsCMPartAttributes: case vsCMPart.vsCMPartAttributesWithDelimiter:
                    return attrs.Count > 0 ? TextSpan.FromBounds(attrs.First().SpanStart, attrs.Last().Span.End) : TextSpan.FromBounds(whole, whole);
                case vsCMPart.vsCMPartHeader: return TextSpan.FromBounds(afterAttrs, headEnd);
                case vsCMPart.vsCMPartHeaderWithAttributes: return TextSpan.FromBounds(whole, headEnd);
                case vsCMPart.vsCMPartWhole: return TextSpan.FromBounds(afterAttrs, end);
                case vsCMPart.vsCMPartBody: case vsCMPart.vsCMPartNavigate:
                    return body is var b && b != null ? TextSpan.FromBounds(b.Value.start, b.Value.stop) : TextSpan.FromBounds(afterAttrs, end);
                case vsCMPart.vsCMPartBodyWithDelimiter:
                    return body != null ? TextSpan.FromBounds(headEnd, end) : TextSpan.FromBounds(afterAttrs, end);
                default: return TextSpan.FromBounds(whole, end);
            }
        }

        // C#: the header ends before the body's brace (or expression body / semicolon).
        int HeaderEnd()
        {
            var open = Node.ChildTokens().FirstOrDefault(x => x.IsKind(CS.SyntaxKind.OpenBraceToken));
            var inner = Node.ChildNodes().FirstOrDefault(x => x is CS.Syntax.BlockSyntax || x is CS.Syntax.AccessorListSyntax || x is CS.Syntax.ArrowExpressionClauseSyntax);
            int stop = open.RawKind != 0 ? open.SpanStart : inner?.SpanStart ?? Node.Span.End;
            return Node.FindToken(stop - 1).Span.End;
        }

        // The body: from the line after the header to the start of the closing line.
        (int, int)? Body(string text)
        {
            int start, stop;
            if (Model.IsVB)
            {
                if (Head == Node || Node.ChildNodes().Count() < 2) return null;
                start = Head.Span.End; stop = Node.ChildNodes().Last().SpanStart;
            }
            else
            {
                var holder = Node.ChildNodes().FirstOrDefault(x => x is CS.Syntax.BlockSyntax || x is CS.Syntax.AccessorListSyntax) ?? Node;
                var braces = holder.ChildTokens().Where(x => x.IsKind(CS.SyntaxKind.OpenBraceToken) || x.IsKind(CS.SyntaxKind.CloseBraceToken)).ToList();
                if (braces.Count != 2) return null;
                start = braces[0].Span.End; stop = braces[1].SpanStart;
            }
            int nl = text.IndexOf('\n', start);
            if (nl >= 0 && nl < stop && text.Substring(start, nl - start).Trim() == "") start = nl + 1;
            int ls = text.LastIndexOf('\n', Math.Max(0, stop - 1)) + 1;
            if (ls > start && text.Substring(ls, stop - ls).Trim() == "") stop = ls;
            return (start, Math.Max(start, stop));
        }

        protected static string AsText(VB.Syntax.AsClauseSyntax a) =>
            a is VB.Syntax.SimpleAsClauseSyntax s ? s.Type.ToString() : a is VB.Syntax.AsNewClauseSyntax n && n.NewExpression is VB.Syntax.ObjectCreationExpressionSyntax o ? o.Type.ToString() : null;
        // VB writes an array's ranks on the name too: a() As Integer, b(5) As Integer.
        protected static string Ranks(VB.Syntax.ModifiedIdentifierSyntax i) =>
            i == null ? "" : (i.ArrayBounds == null ? "" : "(" + new string(',', i.ArrayBounds.Arguments.Count - 1) + ")") + string.Concat(i.ArrayRankSpecifiers);

        /// <summary>The declared type as a CodeTypeRef.</summary>
        public CodeTypeRef Type => Host.Wrap<CodeTypeRef>(new TypeRefX(TypeText()));
        protected virtual string TypeText()
        {
            var t = Get<SyntaxNode>(Head, "AsClause") ?? Get<SyntaxNode>(Head, "ReturnType") ?? Get<SyntaxNode>(Head, "Type") ?? Get<SyntaxNode>(Get<SyntaxNode>(Head, "Declaration") ?? Head, "Type");
            if (t is VB.Syntax.AsClauseSyntax a) return AsText(a);
            return t?.ToString() ?? (GetValue(Head, "SubOrFunctionKeyword") is SyntaxToken k && k.ValueText == "Sub" || Head is VB.Syntax.SubNewStatementSyntax ? "Void" : "Object");
        }
    }

    public class TypeElementX : ElementX
    {
        public TypeElementX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { }
        public bool IsAbstract => Has("mustinherit", "abstract");
        public vsCMInheritanceKind InheritanceKind => Has("mustinherit", "abstract") ? vsCMInheritanceKind.vsCMInheritanceKindAbstract : Has("notinheritable", "sealed") ? vsCMInheritanceKind.vsCMInheritanceKindSealed : vsCMInheritanceKind.vsCMInheritanceKindNone;
        public vsCMClassKind ClassKind => Kind == vsCMElement.vsCMElementModule ? vsCMClassKind.vsCMClassKindModule : Has("partial") ? vsCMClassKind.vsCMClassKindPartialClass : vsCMClassKind.vsCMClassKindMainClass;
        public CodeNamespace Namespace => Host.Wrap<CodeNamespace>(Ancestors().OfType<NamespaceX>().FirstOrDefault());
        public CodeElements Parts => Host.Wrap<CodeElements>(new CodeElementsX(AllParts, this));
        // As in Visual Studio, the parts of a type are its declarations of that full name in the files of its project (the others read as saved).
        public IEnumerable<ElementX> AllParts => new[] { this }.Concat(Model.Item.Project.Items.All().Where(i => i != Model.Item && System.IO.File.Exists(i.Path ?? "") && i.Path.EndsWith(Model.IsVB ? ".vb" : ".cs")).Select(CodeModelX.For)
            .SelectMany(m => m.Saved)
            .Where(e => e.Kind == Kind && e.FullName == FullName));

        // Base names: VB Inherits/Implements statements; in C# the base list, where a name I… is taken for an interface.
        IEnumerable<(string name, bool isInterface)> BaseNames =>
            Model.IsVB ? Node.ChildNodes().OfType<VB.Syntax.InheritsOrImplementsStatementSyntax>().SelectMany(st => st.ChildNodes().Select(t => (t.ToString(), st is VB.Syntax.ImplementsStatementSyntax || Kind == vsCMElement.vsCMElementInterface)))
            : ((Node as CS.Syntax.BaseTypeDeclarationSyntax)?.BaseList?.Types.Select(t => t.Type.ToString()) ?? Enumerable.Empty<string>())
                .Select(n => (n, Kind == vsCMElement.vsCMElementInterface || System.Text.RegularExpressions.Regex.IsMatch(n.Split('.').Last(), "^I[A-Z]")));
        /// <summary>
        /// Each base is matched by its simple name only: the first code type of that name in this
        /// file's current text, else in any saved file of the solution. A C# name that looks like
        /// I… counts as an interface. Visual Studio resolves each base from its declaration
        /// instead, so a class named like an interface, or two types that share a name in different
        /// namespaces, can be listed differently there.
        /// </summary>
        CodeElements Types(bool interfaces) => Host.Wrap<CodeElements>(new CodeElementsX(BaseNames.Where(b => b.isInterface == interfaces && (Kind != vsCMElement.vsCMElementInterface || interfaces == false))
            .Select(b => (object)Model.All(Model.Top).FirstOrDefault(e => e.IsCodeType && e.Name == b.name) ?? Elsewhere(b.name) ?? new RefTypeX(Model, b.name, b.isInterface)), this));
        // As in Visual Studio, a base declared in another file of the solution is its element there (read from the files as saved).
        object Elsewhere(string name) => Model.Item.Project.Solution.AllProjects.SelectMany(p => p.Items.All()).Where(i => System.IO.File.Exists(i.Path ?? "") && (i.Path.EndsWith(".vb") || i.Path.EndsWith(".cs"))).Select(CodeModelX.For)
            .SelectMany(m => m.Saved)
            .FirstOrDefault(e => e.IsCodeType && e.Name == name);
        public CodeElements Bases => Types(false);
        public CodeElements ImplementedInterfaces => Types(true);
        IEnumerable<ElementX> Ancestors() { for (var e = ParentElement; e != null; e = e.ParentElement) yield return e; }
    }

    /// <summary>A type named as a base but declared elsewhere.</summary>
    [As(typeof(CodeClass2), typeof(CodeInterface2), typeof(CodeType), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class RefTypeX
    {
        readonly CodeModelX model;
        /// <summary>
        /// Gives only the name, kind, location, language and IsCodeType. Visual Studio's CodeType
        /// for such a type also has members such as Members, Bases and Namespace, and this stub
        /// lacks them.
        /// </summary>
        public RefTypeX(CodeModelX model, string name, bool isInterface) { this.model = model; FullName = name; Kind = isInterface ? vsCMElement.vsCMElementInterface : vsCMElement.vsCMElementClass; }
        public string Name => FullName.Split('.').Last();
        public string FullName { get; }
        public vsCMElement Kind { get; }
        public bool IsCodeType => true;
        public vsCMInfoLocation InfoLocation => vsCMInfoLocation.vsCMInfoLocationExternal;
        public string Language => model.Language;
    }

    [As(typeof(CodeClass2), typeof(CodeClass), typeof(CodeType), typeof(CodeElement), typeof(CodeElement2))] public sealed class ClassX : TypeElementX { public ClassX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { } }
    [As(typeof(CodeStruct2), typeof(CodeStruct), typeof(CodeType), typeof(CodeElement), typeof(CodeElement2))] public sealed class StructX : TypeElementX { public StructX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { } }
    [As(typeof(CodeInterface2), typeof(CodeInterface), typeof(CodeType), typeof(CodeElement), typeof(CodeElement2))] public sealed class InterfaceX : TypeElementX { public InterfaceX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { } }
    [As(typeof(CodeEnum), typeof(CodeType), typeof(CodeElement), typeof(CodeElement2))] public sealed class EnumX : TypeElementX { public EnumX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { } }
    [As(typeof(CodeDelegate2), typeof(CodeDelegate), typeof(CodeType), typeof(CodeElement), typeof(CodeElement2))] public sealed class DelegateX : TypeElementX { public DelegateX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { } }
    [As(typeof(CodeNamespace), typeof(CodeElement), typeof(CodeElement2))] public sealed class NamespaceX : ElementX { public NamespaceX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { } }

    [As(typeof(CodeImport), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class ImportX : ElementX
    {
        public ImportX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { }
        public string Namespace => Node is VB.Syntax.ImportsStatementSyntax i ? i.ImportsClauses.ToString() : ((CS.Syntax.UsingDirectiveSyntax)Node).Name?.ToString();
        public override string Name => Namespace;
        public string Alias => (Node as CS.Syntax.UsingDirectiveSyntax)?.Alias?.Name.ToString() ?? ((Node as VB.Syntax.ImportsStatementSyntax)?.ImportsClauses.FirstOrDefault() as VB.Syntax.SimpleImportsClauseSyntax)?.Alias?.Identifier.ValueText ?? "";
    }

    /// <summary>Members with overriding and parameters: functions and properties.</summary>
    public class MemberX : ElementX
    {
        public MemberX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p, SyntaxToken? name = null) : base(m, k, n, p, name) { }
        public vsCMOverrideKind OverrideKind =>
            (Has("mustoverride", "abstract") ? vsCMOverrideKind.vsCMOverrideKindAbstract : 0) | (Has("overridable", "virtual") ? vsCMOverrideKind.vsCMOverrideKindVirtual : 0)
            | (Has("overrides", "override") ? vsCMOverrideKind.vsCMOverrideKindOverride : 0) | (Has("shadows", "new") ? vsCMOverrideKind.vsCMOverrideKindNew : 0)
            | (Has("notoverridable", "sealed") ? vsCMOverrideKind.vsCMOverrideKindSealed : 0);
        public bool MustImplement => Has("mustoverride", "abstract") || ParentElement?.Kind == vsCMElement.vsCMElementInterface;
        public bool CanOverride => Has("mustoverride", "overridable", "overrides", "abstract", "virtual", "override") && !Has("notoverridable", "sealed");
    }

    [As(typeof(CodeFunction2), typeof(CodeFunction), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class FunctionX : MemberX
    {
        public FunctionX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p, SyntaxToken? name = null) : base(m, k, n, p, name) { }
        string Accessor => (Head as VB.Syntax.AccessorStatementSyntax)?.AccessorKeyword.ValueText ?? (Node as CS.Syntax.AccessorDeclarationSyntax)?.Keyword.ValueText;
        public vsCMFunction FunctionKind =>
            Accessor != null && ParentElement?.Kind == vsCMElement.vsCMElementProperty ? (Accessor.Equals("get", StringComparison.OrdinalIgnoreCase) ? vsCMFunction.vsCMFunctionPropertyGet : vsCMFunction.vsCMFunctionPropertySet)
            : Head is VB.Syntax.SubNewStatementSyntax || Node is CS.Syntax.ConstructorDeclarationSyntax ? vsCMFunction.vsCMFunctionConstructor
            : Node is CS.Syntax.DestructorDeclarationSyntax ? vsCMFunction.vsCMFunctionDestructor
            : Head is VB.Syntax.OperatorStatementSyntax || Node is CS.Syntax.OperatorDeclarationSyntax || Node is CS.Syntax.ConversionOperatorDeclarationSyntax ? vsCMFunction.vsCMFunctionOperator
            : Head is VB.Syntax.MethodBaseSyntax && Head.ChildTokens().Any(t => t.ValueText == "Sub") ? vsCMFunction.vsCMFunctionSub : vsCMFunction.vsCMFunctionFunction;
    }

    [As(typeof(CodeProperty2), typeof(CodeProperty), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class PropertyX2 : MemberX
    {
        public PropertyX2(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p) : base(m, k, n, p) { }
        CodeFunction Accessor(string keyword)
        {
            var a = Node.DescendantNodes().FirstOrDefault(x => (x as VB.Syntax.AccessorBlockSyntax)?.AccessorStatement.AccessorKeyword.ValueText == keyword || (x as CS.Syntax.AccessorDeclarationSyntax)?.Keyword.ValueText == keyword.ToLowerInvariant());
            return a == null ? null : Host.Wrap<CodeFunction>(new FunctionX(Model, vsCMElement.vsCMElementFunction, a, this, GetValue(Head, "Identifier") as SyntaxToken? ?? GetValue(Head, "ThisKeyword") as SyntaxToken?));
        }
        public CodeFunction Getter => Accessor("Get");
        public CodeFunction Setter => Accessor("Set");
        public bool IsDefault => Has("default");
        // As in Visual Studio, the parent of a property in an interface or a structure too (Parent is a class).
        public CodeElement Parent2 => Host.Wrap<CodeElement>(ParentElement);
        public vsCMPropertyKind ReadWrite =>
            Has("readonly") || Node is CS.Syntax.BasePropertyDeclarationSyntax c && c.AccessorList != null && !c.AccessorList.Accessors.Any(a => !a.Keyword.IsKind(CS.SyntaxKind.GetKeyword)) || Node is CS.Syntax.PropertyDeclarationSyntax e && e.ExpressionBody != null ? vsCMPropertyKind.vsCMPropertyKindReadOnly
            : Has("writeonly") || Node is CS.Syntax.BasePropertyDeclarationSyntax w && w.AccessorList != null && !w.AccessorList.Accessors.Any(a => a.Keyword.IsKind(CS.SyntaxKind.GetKeyword)) ? vsCMPropertyKind.vsCMPropertyKindWriteOnly
            : vsCMPropertyKind.vsCMPropertyKindReadWrite;
    }

    [As(typeof(CodeVariable2), typeof(CodeVariable), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class VariableX : ElementX
    {
        public VariableX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p, SyntaxToken? name) : base(m, k, n, p, name) { }
        public bool IsConstant => Has("const");
        public vsCMConstKind ConstKind => Has("const") ? vsCMConstKind.vsCMConstKindConst : Has("readonly") ? vsCMConstKind.vsCMConstKindReadOnly : vsCMConstKind.vsCMConstKindNone;
        public object InitExpression => (NameToken?.Parent?.Parent as VB.Syntax.VariableDeclaratorSyntax)?.Initializer?.Value.ToString() ?? (NameToken?.Parent as CS.Syntax.VariableDeclaratorSyntax)?.Initializer?.Value.ToString()
            ?? (Node as CS.Syntax.EnumMemberDeclarationSyntax)?.EqualsValue?.Value.ToString() ?? (Node as VB.Syntax.EnumMemberDeclarationSyntax)?.Initializer?.Value.ToString() ?? "";
        protected override string TypeText() =>
            NameToken is SyntaxToken t && t.Parent?.Parent is VB.Syntax.VariableDeclaratorSyntax d ? (AsText(d.AsClause) ?? "Object") + Ranks(t.Parent as VB.Syntax.ModifiedIdentifierSyntax) : ParentElement?.Kind == vsCMElement.vsCMElementEnum ? ParentElement.Name : base.TypeText();
    }

    [As(typeof(CodeEvent), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class EventX : MemberX
    {
        public EventX(CodeModelX m, vsCMElement k, SyntaxNode n, ElementX p, SyntaxToken? name) : base(m, k, n, p, name) { }
        public bool IsPropertyStyleEvent => Node is CS.Syntax.EventDeclarationSyntax || Node is VB.Syntax.EventBlockSyntax;
    }

    [As(typeof(CodeParameter2), typeof(CodeParameter), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class ParamX : ElementX
    {
        public ParamX(CodeModelX m, SyntaxNode n, ElementX p) : base(m, vsCMElement.vsCMElementParameter, n, p,
            n is VB.Syntax.ParameterSyntax v ? v.Identifier.Identifier : ((CS.Syntax.ParameterSyntax)n).Identifier) { }
        public vsCMParameterKind ParameterKind =>
            (Has("byref", "ref") ? vsCMParameterKind.vsCMParameterKindRef : 0) | (Has("out") ? vsCMParameterKind.vsCMParameterKindOut : 0)
            | (Has("optional") || Node is CS.Syntax.ParameterSyntax c && c.Default != null ? vsCMParameterKind.vsCMParameterKindOptional : 0)
            | (Has("paramarray", "params") ? vsCMParameterKind.vsCMParameterKindParamArray : 0);
        public string DefaultValue => (Node as VB.Syntax.ParameterSyntax)?.Default?.Value.ToString() ?? (Node as CS.Syntax.ParameterSyntax)?.Default?.Value.ToString() ?? "";
        protected override string TypeText() => base.TypeText() + Ranks((Node as VB.Syntax.ParameterSyntax)?.Identifier);
    }

    /// <summary>An attribute: its name, its argument text and the arguments one by one.</summary>
    [As(typeof(CodeAttribute2), typeof(CodeAttribute), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class AttrX : ElementX
    {
        public AttrX(CodeModelX m, SyntaxNode n, ElementX p) : base(m, vsCMElement.vsCMElementAttribute, n, p) { }
        IEnumerable<SyntaxNode> Args => Node.ChildNodes().Where(x => x.GetType().Name.EndsWith("ArgumentListSyntax")).SelectMany(l => l.ChildNodes());
        public override string Name => Get<SyntaxNode>(Node, "Name").ToString();
        public string Value => string.Join(", ", Args.Select(a => a.ToString()));
        public string Target => (Get<SyntaxNode>(Node, "Target") ?? Get<SyntaxNode>(Node.Parent, "Target"))?.ToString().TrimEnd(':') ?? "";
        public CodeElements Arguments => Host.Wrap<CodeElements>(new CodeElementsX(Args.Select(a => new ArgX(Model, a, this)), this));
    }

    [As(typeof(CodeAttributeArgument), typeof(CodeElement), typeof(CodeElement2))]
    public sealed class ArgX : ElementX
    {
        public ArgX(CodeModelX m, SyntaxNode n, ElementX p) : base(m, vsCMElement.vsCMElementOther, n, p) { }
        public override string Name => Node is VB.Syntax.SimpleArgumentSyntax v ? v.NameColonEquals?.Name.ToString() ?? "" : ((CS.Syntax.AttributeArgumentSyntax)Node).NameEquals?.Name.ToString() ?? ((CS.Syntax.AttributeArgumentSyntax)Node).NameColon?.Name.ToString() ?? "";
        public string Value => Node is VB.Syntax.SimpleArgumentSyntax v ? v.Expression.ToString() : ((CS.Syntax.AttributeArgumentSyntax)Node).Expression.ToString();
    }

    /// <summary>
    /// Holds only the type's text as written in the declaration. Visual Studio's CodeTypeRef also
    /// gives CodeType, ElementType and Rank, and this stub lacks them.
    /// </summary>
    [As(typeof(CodeTypeRef))]
    public sealed class TypeRefX
    {
        static readonly Dictionary<string, vsCMTypeRef> kinds = new Dictionary<string, vsCMTypeRef>(StringComparer.OrdinalIgnoreCase)
        {
            ["Void"] = vsCMTypeRef.vsCMTypeRefVoid, ["void"] = vsCMTypeRef.vsCMTypeRefVoid, ["String"] = vsCMTypeRef.vsCMTypeRefString, ["Object"] = vsCMTypeRef.vsCMTypeRefObject,
            ["Byte"] = vsCMTypeRef.vsCMTypeRefByte, ["Char"] = vsCMTypeRef.vsCMTypeRefChar, ["Short"] = vsCMTypeRef.vsCMTypeRefShort, ["Integer"] = vsCMTypeRef.vsCMTypeRefInt,
            ["int"] = vsCMTypeRef.vsCMTypeRefInt, ["Long"] = vsCMTypeRef.vsCMTypeRefLong, ["Single"] = vsCMTypeRef.vsCMTypeRefFloat, ["float"] = vsCMTypeRef.vsCMTypeRefFloat,
            ["Double"] = vsCMTypeRef.vsCMTypeRefDouble, ["Decimal"] = vsCMTypeRef.vsCMTypeRefDecimal, ["Boolean"] = vsCMTypeRef.vsCMTypeRefBool, ["bool"] = vsCMTypeRef.vsCMTypeRefBool,
        };
        public TypeRefX(string text) { AsString = text; }
        public string AsString { get; }
        /// <summary>
        /// Returns the text as written, for example "int" or "List&lt;string&gt;". Visual Studio's
        /// AsFullName gives the type's fully qualified name instead.
        /// </summary>
        public string AsFullName => AsString;
        /// <summary>
        /// The kind is chosen from the text alone. Any text that ends in ")" or "]" is taken for an
        /// array. Otherwise only the spellings in the table map to a basic kind, and because the
        /// table ignores case, "long" also finds "Long". Anything else, such as System.Int32, gives
        /// vsCMTypeRefCodeType here, where Visual Studio resolves the type and gives
        /// vsCMTypeRefInt.
        /// </summary>
        public vsCMTypeRef TypeKind => AsString.EndsWith(")") || AsString.EndsWith("]") ? vsCMTypeRef.vsCMTypeRefArray : kinds.TryGetValue(AsString, out var k) ? k : vsCMTypeRef.vsCMTypeRefCodeType;
    }
}
