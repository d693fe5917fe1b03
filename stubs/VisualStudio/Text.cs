// Part of the stand-in for Visual Studio's automation model (see Host.cs): not Visual Studio itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using EnvDTE;

namespace VisualStudio
{
    /// <summary>A document's text. Held with "\n" line breaks, so a line break counts as one
    /// character as in Visual Studio; handed out and saved with the file's own line breaks.</summary>
    public sealed class TextBuffer
    {
        readonly List<WeakReference<EditPointX>> points = new List<WeakReference<EditPointX>>();
        readonly Stack<string> undo = new Stack<string>();
        int[] lineStarts;
        public readonly string NewLine;
        public string Text { get; private set; }
        public int Version { get; private set; }
        public bool Dirty;
        public event Action Changed;

        public TextBuffer(string raw)
        {
            NewLine = raw.Contains("\r\n") || !raw.Contains("\n") ? "\r\n" : "\n";
            Text = In(raw);
        }

        public static string In(string s) => s.Replace("\r\n", "\n").Replace('\r', '\n');
        public string Out(string s) => NewLine == "\n" ? s : s.Replace("\n", NewLine);
        public string Raw => Out(Text);

        int[] Starts => lineStarts ?? (lineStarts = new[] { 0 }.Concat(Enumerable.Range(0, Text.Length).Where(i => Text[i] == '\n').Select(i => i + 1)).ToArray());
        public int LineCount => Starts.Length;
        public int LineStart(int line) => Starts[Math.Max(1, Math.Min(line, LineCount)) - 1];
        public int LineEnd(int line) => line >= LineCount ? Text.Length : LineStart(line + 1) - 1;
        public int LineOf(int offset)
        {
            int i = Array.BinarySearch(Starts, offset);
            return (i >= 0 ? i : ~i - 1) + 1;
        }
        public int Clamp(int offset) => Math.Max(0, Math.Min(offset, Text.Length));

        public void Track(EditPointX p) => points.Add(new WeakReference<EditPointX>(p));

        /// <summary>Replaces [start, end) by s; points after it move, points inside go to its start, mover goes after s.</summary>
        public void Replace(int start, int end, string s, EditPointX mover = null)
        {
            s = In(s);
            if (start > end) { var t = start; start = end; end = t; }
            if (UndoContextX.Current == null || !UndoContextX.Current.Saved.Contains(this))
            {
                undo.Push(Text);
                UndoContextX.Current?.Saved.Add(this);
            }
            Text = Text.Substring(0, start) + s + Text.Substring(end);
            int delta = s.Length - (end - start);
            points.RemoveAll(w => !w.TryGetTarget(out _));
            foreach (var w in points)
                if (w.TryGetTarget(out var p) && p != mover)
                    p.Offset = p.Offset >= end && end > start || p.Offset > end ? p.Offset + delta : p.Offset > start ? start : p.Offset;
            if (mover != null) mover.Offset = start + s.Length;
            Touch();
        }

        /// <summary>Takes a whole new text (typed in an editor) as the smallest replacement.</summary>
        public void SetText(string raw)
        {
            var s = In(raw);
            if (s == Text) return;
            int a = 0, n = Math.Min(s.Length, Text.Length);
            while (a < n && s[a] == Text[a]) a++;
            int b = 0;
            while (b < n - a && s[s.Length - 1 - b] == Text[Text.Length - 1 - b]) b++;
            Replace(a, Text.Length - b, s.Substring(a, s.Length - b - a));
        }

        public bool Undo()
        {
            if (undo.Count == 0) return false;
            Text = undo.Pop();
            foreach (var w in points) if (w.TryGetTarget(out var p)) p.Offset = Clamp(p.Offset);
            Touch();
            return true;
        }

        void Touch() { lineStarts = null; Version++; Dirty = true; Changed?.Invoke(); }

        public void Save(string path) { File.WriteAllText(path, Raw); Dirty = false; }

        /// <summary>Visual Studio 2008's own regular expressions, turned into .NET ones.</summary>
        public static string FromVsRegex(string p)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < p.Length; i++)
            {
                char c = p[i];
                string rest = p.Substring(i);
                if (c == '\\' && i + 1 < p.Length) { sb.Append(c).Append(p[++i]); continue; }
                // ":Wh" becomes only a space or a tab here, the same as ":b"; in Visual Studio's
                // own regular expression syntax ":Wh" matches every kind of whitespace.
                if (rest.StartsWith(":Wh")) { sb.Append(@"[ \t]"); i += 2; continue; }
                if (rest.StartsWith(":b")) { sb.Append(@"[ \t]"); i++; continue; }
                if (rest.StartsWith(":i")) { sb.Append(@"([a-zA-Z_$][a-zA-Z0-9_$]*)"); i++; continue; }
                if (rest.StartsWith(":z")) { sb.Append(@"([0-9]+)"); i++; continue; }
                if (rest.StartsWith(":q")) { sb.Append("(\"[^\"]*\"|'[^']*')"); i++; continue; }
                if (rest.StartsWith(":a")) { sb.Append("[a-zA-Z0-9]"); i++; continue; }
                if (rest.StartsWith(":c")) { sb.Append("[a-zA-Z]"); i++; continue; }
                if (rest.StartsWith(":d")) { sb.Append("[0-9]"); i++; continue; }
                if (rest.StartsWith(":h")) { sb.Append("([0-9a-fA-F]+)"); i++; continue; }
                if (rest.StartsWith("~(")) { sb.Append("(?!"); i++; continue; }
                switch (c)
                {
                    case '{': sb.Append('('); break;
                    case '}': sb.Append(')'); break;
                    case '@': sb.Append("*?"); break;
                    case '#': sb.Append("+?"); break;
                    case '<': sb.Append(@"\b(?=\w)"); break;
                    case '>': sb.Append(@"\b(?<=\w)"); break;
                    case '(': sb.Append("(?:"); break;
                    default: sb.Append(c); break;
                }
            }
            return sb.ToString();
        }

        /// <summary>The pattern as a .NET regular expression, under vsFindOptions.</summary>
        public static Regex Pattern(string pattern, int options)
        {
            var o = (vsFindOptions)options;
            string p = o.HasFlag(vsFindOptions.vsFindOptionsRegularExpression) ? FromVsRegex(pattern)
                : o.HasFlag(vsFindOptions.vsFindOptionsWildcards) ? Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".").Replace(@"\#", "[0-9]")
                : Regex.Escape(pattern);
            if (o.HasFlag(vsFindOptions.vsFindOptionsMatchWholeWord)) p = @"(?<!\w)" + p + @"(?!\w)";
            return new Regex(p, RegexOptions.Multiline | (o.HasFlag(vsFindOptions.vsFindOptionsMatchCase) ? 0 : RegexOptions.IgnoreCase));
        }

        /// <summary>The ranges Visual Studio gives for a match: the whole match, then each tagged group.</summary>
        public TextRangesX Ranges(Match m, TextDocumentX doc) =>
            new TextRangesX(m.Groups.Cast<Group>().Select(g => new TextRangeX(new EditPointX(doc, g.Index), new EditPointX(doc, g.Index + g.Length))));
    }

    /// <summary>EditPoint, TextPoint and VirtualPoint: an offset in a buffer that follows edits.</summary>
    [As(typeof(EditPoint), typeof(TextPoint), typeof(VirtualPoint))]
    public sealed class EditPointX
    {
        public readonly TextDocumentX Doc;
        TextBuffer B => Doc.Buffer;
        public int Offset;

        public EditPointX(TextDocumentX doc, int offset) { Doc = doc; Offset = doc.Buffer.Clamp(offset); doc.Buffer.Track(this); }

        static int Off(object p) => ((EditPointX)Host.Unwrap(p)).Offset;
        int Target(object pointOrCount) => pointOrCount is int n ? Step(n) : Off(pointOrCount);
        int Step(int n) => B.Clamp(Offset + n);

        public TextDocument Parent => Host.Wrap<TextDocument>(Doc);
        public int Line => B.LineOf(Offset);
        public int LineCharOffset => Offset - B.LineStart(Line) + 1;
        public int AbsoluteCharOffset => Offset + 1;
        public bool AtEndOfDocument => Offset == B.Text.Length;
        public bool AtStartOfLine => Offset == B.LineStart(Line);
        public bool AtEndOfLine => Offset == B.LineEnd(Line);
        public int LineLength => B.LineEnd(Line) - B.LineStart(Line);

        public CodeElement CodeElement(vsCMElement scope)
        {
            var item = Doc.Document.Item;
            try { return item?.Project.Language == null ? null : CodeModelX.For(item).CodeElementFromPoint(this, scope); }
            catch (ArgumentException) { return null; }
        }
        public EditPoint CreateEditPoint() => Host.Wrap<EditPoint>(new EditPointX(Doc, Offset));
        /// <summary>
        /// The how and pointOrCount arguments are ignored and the result is always true, unlike
        /// Visual Studio, which uses how to place the text in the pane.
        /// </summary>
        public bool TryToShow(vsPaneShowHow how = vsPaneShowHow.vsPaneShowCentered, object pointOrCount = null) { Doc.Document.Show(Offset); return true; }

        public void CharLeft(int count = 1) => Offset = Step(-count);
        public void CharRight(int count = 1) => Offset = Step(count);
        public void LineDown(int count = 1) => MoveToLineAndOffset(Math.Min(Line + count, B.LineCount), LineCharOffset);
        public void LineUp(int count = 1) => MoveToLineAndOffset(Math.Max(Line - count, 1), LineCharOffset);
        public void StartOfLine() => Offset = B.LineStart(Line);
        public void EndOfLine() => Offset = B.LineEnd(Line);
        public void StartOfDocument() => Offset = 0;
        public void EndOfDocument() => Offset = B.Text.Length;
        public void MoveToAbsoluteOffset(int offset) => Offset = B.Clamp(offset - 1);
        public void MoveToPoint(object point) => Offset = Off(point);
        public void MoveToLineAndOffset(int line, int offset)
        {
            if (line < 1 || line > B.LineCount || offset < 1) throw new ArgumentException("The line or offset is out of range.");
            Offset = Math.Min(B.LineStart(line) + offset - 1, B.LineEnd(line));
        }
        public void WordRight(int count = 1)
        {
            for (var t = B.Text; count-- > 0 && Offset < t.Length;)
            {
                int k = Kind(t[Offset]);
                while (Offset < t.Length && Kind(t[Offset]) == k && t[Offset] != '\n') Offset++;
                if (Offset < t.Length && t[Offset] == '\n' && k != 0) continue;
                while (Offset < t.Length && (t[Offset] == ' ' || t[Offset] == '\t')) Offset++;
            }
        }
        public void WordLeft(int count = 1)
        {
            for (var t = B.Text; count-- > 0 && Offset > 0;)
            {
                while (Offset > 0 && (t[Offset - 1] == ' ' || t[Offset - 1] == '\t')) Offset--;
                if (Offset > 0 && t[Offset - 1] == '\n') { Offset--; continue; }
                int k = Offset > 0 ? Kind(t[Offset - 1]) : 0;
                while (Offset > 0 && Kind(t[Offset - 1]) == k && t[Offset - 1] != '\n') Offset--;
            }
        }
        static int Kind(char c) => char.IsLetterOrDigit(c) || c == '_' ? 1 : char.IsWhiteSpace(c) ? 0 : 2;

        public string GetText(object pointOrCount)
        {
            int a = Offset, b = Target(pointOrCount);
            return B.Out(B.Text.Substring(Math.Min(a, b), Math.Abs(b - a)));
        }
        public string GetLines(int start, int end) =>
            B.Out(B.Text.Substring(B.LineStart(start), Math.Max(0, B.LineEnd(end - 1) - B.LineStart(start))));
        public void Insert(string text) => B.Replace(Offset, Offset, text, this);
        public void Delete(object pointOrCount) => B.Replace(Offset, Target(pointOrCount), "");
        public void ReplaceText(object pointOrCount, string text, int flags)
        {
            int a = Math.Min(Offset, Target(pointOrCount)), b = Math.Max(Offset, Target(pointOrCount));
            var end = new EditPointX(Doc, b);
            B.Replace(a, b, text, end);
            // Of the vsEPReplaceTextOptions flags only the autoformat one is read. Keeping
            // markers, normalizing line breaks and converting between tabs and spaces are ignored
            // here, unlike Visual Studio, which honours each of these flags.
            if ((flags & (int)vsEPReplaceTextOptions.vsEPReplaceTextAutoformat) != 0) Doc.Format(a, end.Offset);
        }
        public void SmartFormat(object point) => Doc.Format(Math.Min(Offset, Off(point)), Math.Max(Offset, Off(point)) + 1);

        public bool FindPattern(string pattern, int options, ref EditPoint endPoint, ref TextRanges tags)
        {
            var o = (vsFindOptions)options;
            bool back = o.HasFlag(vsFindOptions.vsFindOptionsBackwards);
            var matches = TextBuffer.Pattern(pattern, options).Matches(B.Text).Cast<Match>();
            var m = o.HasFlag(vsFindOptions.vsFindOptionsFromStart) ? matches.FirstOrDefault()
                : back ? matches.LastOrDefault(x => x.Index < Offset) : matches.FirstOrDefault(x => x.Index >= Offset);
            if (m == null) return false;
            Offset = m.Index;
            endPoint = Host.Wrap<EditPoint>(new EditPointX(Doc, m.Index + m.Length));
            tags = Host.Wrap<TextRanges>(B.Ranges(m, Doc));
            return true;
        }
        public bool ReplacePattern(object point, string pattern, string replace, int options, ref TextRanges tags)
        {
            int a = Math.Min(Offset, Off(point)), b = Math.Max(Offset, Off(point));
            var rx = TextBuffer.Pattern(pattern, options);
            bool vs = ((vsFindOptions)options).HasFlag(vsFindOptions.vsFindOptionsRegularExpression);
            var found = rx.Matches(B.Text.Substring(a, b - a)).Cast<Match>().Reverse().ToList();
            if (found.Count == 0) return false;
            var ranges = new List<TextRangeX>();
            foreach (var m in found)
            {
                var s = vs ? m.Result(Regex.Replace(replace, @"\\(\d)", "$$$1")) : replace;
                B.Replace(a + m.Index, a + m.Index + m.Length, s);
                ranges.Insert(0, new TextRangeX(new EditPointX(Doc, a + m.Index), new EditPointX(Doc, a + m.Index + s.Length)));
            }
            tags = Host.Wrap<TextRanges>(new TextRangesX(ranges));
            return true;
        }
    }

    [As(typeof(TextRange))]
    public sealed class TextRangeX
    {
        readonly EditPointX start, end;
        public TextRangeX(EditPointX start, EditPointX end) { this.start = start; this.end = end; }
        public EditPoint StartPoint => Host.Wrap<EditPoint>(start);
        public EditPoint EndPoint => Host.Wrap<EditPoint>(end);
    }

    [As(typeof(TextRanges))]
    public sealed class TextRangesX
    {
        readonly List<TextRangeX> items;
        public TextRangesX(IEnumerable<TextRangeX> items) { this.items = items.ToList(); }
        public int Count => items.Count;
        public TextRange Item(object index) => Host.Wrap<TextRange>(items[Convert.ToInt32(index) - 1]);
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>An undo group opened through DTE.UndoContext: the first change of each buffer in it is what Edit.Undo goes back to.</summary>
    [As(typeof(UndoContext))]
    public sealed class UndoContextX
    {
        public static UndoContextX Current;
        public readonly HashSet<TextBuffer> Saved = new HashSet<TextBuffer>();
        public bool IsOpen => Current == this;
        /// <summary>
        /// The strict argument is ignored in this stub.
        /// </summary>
        public void Open(string name, bool strict = false) { Saved.Clear(); Current = this; }
        public void Close() => Current = null;
        public void SetAborted() { foreach (var b in Saved) b.Undo(); Current = null; }
    }

    /// <summary>The text of a document: TextDocument, with the caret as TextSelection.</summary>
    [As(typeof(TextDocument))]
    public sealed class TextDocumentX
    {
        public readonly DocumentX Document;
        public readonly TextBuffer Buffer;
        public readonly TextSelectionX Sel;

        public TextDocumentX(DocumentX document, TextBuffer buffer)
        {
            Document = document; Buffer = buffer;
            Sel = new TextSelectionX(this);
        }

        public Document Parent => Host.Wrap<Document>(Document);
        public string Language => Document.Language;
        public TextPoint StartPoint => Host.Wrap<TextPoint>(new EditPointX(this, 0));
        public TextPoint EndPoint => Host.Wrap<TextPoint>(new EditPointX(this, Buffer.Text.Length));
        public TextSelection Selection => Host.Wrap<TextSelection>(Sel);
        public EditPoint CreateEditPoint(object textPoint = null) =>
            Host.Wrap<EditPoint>(new EditPointX(this, textPoint == null ? 0 : ((EditPointX)Host.Unwrap(textPoint)).Offset));

        /// <summary>Re-indents the lines touching [start, end) by their nesting in the code (SmartFormat).</summary>
        public void Format(int start, int end)
        {
            var depths = CodeModelX.Depths(Buffer.Text, Document.Language);
            if (depths == null) return;
            int first = Buffer.LineOf(start), last = Buffer.LineOf(Math.Max(start, end - 1));
            for (int line = last; line >= first; line--)
            {
                int a = Buffer.LineStart(line), b = a;
                while (b < Buffer.Text.Length && (Buffer.Text[b] == ' ' || Buffer.Text[b] == '\t')) b++;
                if (b == Buffer.LineEnd(line) || !depths.TryGetValue(line, out var depth)) continue;
                var indent = new string(' ', depth * Document.IndentSize);
                if (Buffer.Text.Substring(a, b - a) != indent) Buffer.Replace(a, b, indent);
            }
        }
    }

    /// <summary>The caret and selection of a text document: an anchor and an active point.</summary>
    [As(typeof(TextSelection))]
    public sealed class TextSelectionX
    {
        readonly TextDocumentX doc;
        public readonly EditPointX Anchor, Active;
        public event Action Moved;

        public TextSelectionX(TextDocumentX doc) { this.doc = doc; Anchor = new EditPointX(doc, 0); Active = new EditPointX(doc, 0); }

        public TextDocument Parent => Host.Wrap<TextDocument>(doc);
        public VirtualPoint ActivePoint => Host.Wrap<VirtualPoint>(new EditPointX(doc, Active.Offset));
        public VirtualPoint TopPoint => Host.Wrap<VirtualPoint>(new EditPointX(doc, Math.Min(Anchor.Offset, Active.Offset)));
        public VirtualPoint BottomPoint => Host.Wrap<VirtualPoint>(new EditPointX(doc, Math.Max(Anchor.Offset, Active.Offset)));
        public bool IsEmpty => Anchor.Offset == Active.Offset;
        public string Text
        {
            get => doc.Buffer.Out(doc.Buffer.Text.Substring(Math.Min(Anchor.Offset, Active.Offset), Math.Abs(Active.Offset - Anchor.Offset)));
            set { doc.Buffer.Replace(Math.Min(Anchor.Offset, Active.Offset), Math.Max(Anchor.Offset, Active.Offset), value, Active); Anchor.Offset = Active.Offset; Moved?.Invoke(); }
        }

        public void Select(int anchor, int active, bool extend = false)
        {
            if (!extend) Anchor.Offset = doc.Buffer.Clamp(anchor);
            Active.Offset = doc.Buffer.Clamp(active);
            Moved?.Invoke();
        }
        public void MoveToPoint(object point, bool extend = false) { var o = ((EditPointX)Host.Unwrap(point)).Offset; Select(o, o, extend); }
        public void MoveToLineAndOffset(int line, int offset, bool extend = false)
        {
            var p = new EditPointX(doc, 0);
            p.MoveToLineAndOffset(line, offset);
            Select(p.Offset, p.Offset, extend);
        }
        /// <summary>Replaces the selection by text; vsInsertFlags tell whether the new text stays selected or where the caret goes.</summary>
        public void Insert(string text, int flags = (int)vsInsertFlags.vsInsertFlagsCollapseToEnd)
        {
            int start = Math.Min(Anchor.Offset, Active.Offset);
            Text = text;
            int end = Active.Offset;
            // Only the ContainNewText and CollapseToStart flags are read. InsertAtStart and
            // InsertAtEnd still replace the whole selection here, whereas Visual Studio adds the
            // text at that end of the selection and keeps the selected text.
            if ((flags & (int)vsInsertFlags.vsInsertFlagsContainNewText) != 0) Select(start, end);
            else if ((flags & (int)vsInsertFlags.vsInsertFlagsCollapseToStart) != 0) Select(start, start);
        }
        public void Delete(int count = 1)
        {
            if (IsEmpty) Select(Active.Offset, doc.Buffer.Clamp(Active.Offset + count));
            Text = "";
        }
        public void EndOfLine(bool extend = false) { var o = doc.Buffer.LineEnd(doc.Buffer.LineOf(Active.Offset)); Select(o, o, extend); }
    }
}
