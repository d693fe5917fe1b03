// Stand-in for the Windows SDK's ildasm.exe: `ildasm [/NOBAR] [/QUOTEALLNAMES] [/UTF8] /OUT:FILE ASSEMBLY`
// disassembles ASSEMBLY with Mono's monodis (Debian package mono-utils) and writes the listing to FILE
// in UTF-8, with member references written as ildasm's /QUOTEALLNAMES writes them:
// ['Asm']'Ns.Sub'.'Type'/'Nested'::'Member'.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

/// <summary>
/// Reads ildasm-style options, runs monodis on the assembly and writes its listing, optionally
/// rewriting each TYPE::MEMBER reference with every name in single quotes.
/// </summary>
static class Ildasm
{
    static int Main(string[] args)
    {
        string output = null, input = null;
        bool quote = false;
        foreach (var arg in args)
        {
            var upper = arg.ToUpperInvariant();
            if (upper.StartsWith("/OUT=") || upper.StartsWith("/OUT:")) output = arg.Substring(5).Trim('"');
            else if (upper == "/QUOTEALLNAMES") quote = true;
            else if (upper == "/NOBAR" || upper == "/UTF8" || upper == "/TEXT") { }
            else input = arg.Trim('"');
        }
        if (input == null || !File.Exists(input)) { Console.Error.WriteLine("ildasm: no assembly " + input); return 1; }
        // The listing is monodis's own, so apart from the rewritten member references its layout
        // is not ildasm's.
        var start = new ProcessStartInfo("monodis", "\"" + input + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
        string listing;
        using (var process = Process.Start(start))
        {
            listing = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            if (process.ExitCode != 0) { Console.Error.WriteLine("ildasm: monodis failed on " + input); return 1; }
        }
        var lines = listing.Replace("\r", "").Split('\n').Select(l => quote ? QuoteReferences(l) : l);
        // Without /OUT the listing goes to the console, whereas ildasm given neither /OUT nor
        // /TEXT opens its window.
        if (output == null) foreach (var line in lines) Console.WriteLine(line);
        else File.WriteAllLines(output, lines, new UTF8Encoding(true));
        return 0;
    }

    /// <summary>Rewrites each TYPE::MEMBER of a line with every name in single quotes.</summary>
    static string QuoteReferences(string line)
    {
        var result = new StringBuilder();
        int done = 0;
        for (int at = line.IndexOf("::"); at > 0; at = line.IndexOf("::", at + 2))
        {
            // the member after "::": a quoted name or a plain one
            int end = at + 2;
            if (end < line.Length && line[end] == '\'') end = line.IndexOf('\'', end + 1) + 1;
            else while (end < line.Length && (char.IsLetterOrDigit(line[end]) || "_$`@.".IndexOf(line[end]) >= 0 && line[end] != '.' || line[end] == '.' && end == at + 2)) end++;
            if (end <= at + 2) continue;
            // the type before it: generic arguments <...>, then the dotted name, then [assembly]
            int typeEnd = at, i = at;
            if (line[i - 1] == '>') { for (int depth = 0; i > 0; ) { i--; if (line[i] == '>') depth++; else if (line[i] == '<' && --depth == 0) break; } typeEnd = i; }
            int typeStart = typeEnd;
            while (typeStart > 0 && (char.IsLetterOrDigit(line[typeStart - 1]) || "_$`@./'".IndexOf(line[typeStart - 1]) >= 0)) typeStart--;
            if (typeStart == typeEnd || typeStart < done) continue;
            int asmStart = typeStart;
            if (typeStart > 0 && line[typeStart - 1] == ']') asmStart = line.LastIndexOf('[', typeStart - 1);
            if (asmStart < done) asmStart = typeStart;
            result.Append(line, done, asmStart - done);
            if (asmStart < typeStart) result.Append("['").Append(line, asmStart + 1, typeStart - asmStart - 2).Append("']");
            result.Append(QuoteType(line.Substring(typeStart, typeEnd - typeStart)));
            result.Append(line, typeEnd, at - typeEnd).Append("::").Append(Quote(line.Substring(at + 2, end - at - 2)));
            done = end;
        }
        return result.Append(line, done, line.Length - done).ToString();
    }

    /// <summary>Ns.Sub.Type/Nested gives 'Ns.Sub'.'Type'/'Nested'.</summary>
    static string QuoteType(string name)
    {
        var parts = name.Replace("'", "").Split('/');
        int dot = parts[0].LastIndexOf('.');
        parts[0] = dot < 0 ? Quote(parts[0]) : Quote(parts[0].Substring(0, dot)) + "." + Quote(parts[0].Substring(dot + 1));
        return string.Join("/", parts.Select((p, k) => k == 0 ? p : Quote(p)));
    }

    static string Quote(string name) => "'" + name.Trim('\'') + "'";
}
