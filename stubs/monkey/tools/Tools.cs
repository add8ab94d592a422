// Stand-in for the command-line tools of a Monkey SDK, which this machine lacks: the translator
// (bin/transcc_winnt.exe), the IDE's background checker (junglembc.exe, copied by the IDE as
// bin/junglembc2.exe) and the documentation builder (bin/makedocs_winnt.exe). One small program,
// picked by the name it runs under. It reads real Monkey source: it loads the file and its imports,
// checks that blocks are closed and that every identifier is declared, reports the first error in
// the translator's "file<line> : Error : message" form, and in run mode interprets Main, printing
// what its Print statements print; in the Debug configuration it stops at DebugStop for the IDE's
// debugger (see Pause). Targets are the folders under ../targets.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

class MonkeyError : Exception
{
    public string File; public int Line;
    public MonkeyError(string file, int line, string message) : base(message) { File = file; Line = line; }
}

class RuntimeError : Exception { public RuntimeError(string message) : base(message) { } }

class Tok
{
    public string Text; public char Kind; // 'i' identifier, 'n' number, 's' string, 'o' operator
    public Tok(string text, char kind) { Text = text; Kind = kind; }
    public bool Is(string word) => Kind == 'i' && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
    public override string ToString() => Text;
}

class Stmt
{
    public string File; public int Line; public List<Tok> Toks;
    public int Match = -1; // for block openers: index of the closing statement
    public Stmt(string file, int line, List<Tok> toks) { File = file; Line = line; Toks = toks; }
    public bool Is(string word) => Toks.Count > 0 && Toks[0].Is(word);
    public bool IsEnd(string what) => (Is("End") && (Toks.Count == 1 || Toks[1].Is(what))) || (what == "If" && Is("EndIf"));
}

static class Tools
{
    // The IDE starts the tools by a path joined with backslashes (root\bin\transcc_winnt.exe): read it as a path here too.
    static readonly string Exe = typeof(Tools).Assembly.Location.Replace('\\', Path.DirectorySeparatorChar);
    static readonly string Root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Exe), ".."));

    [System.Runtime.InteropServices.DllImport("libc")] static extern int symlink(string target, string link);

    static int Main(string[] args)
    {
        Console.Out.NewLine = "\r\n"; // lines end as the Windows tools end them: the IDE splits output at CR
        // The IDE names the tools' folder both Bin and bin; an SDK unpacked from a zip (the served demo) has one: link the other.
        string dir = Path.GetFileName(Path.GetDirectoryName(Exe)), other = Path.Combine(Root, dir == "Bin" ? "bin" : "Bin");
        if (dir.Equals("bin", StringComparison.OrdinalIgnoreCase) && !Directory.Exists(other)) symlink(dir, other);
        string name = Path.GetFileNameWithoutExtension(Exe).ToLowerInvariant();
        if (name.StartsWith("makedocs")) return MakeDocs();
        bool check = name.StartsWith("junglembc") || args.Contains("-check");
        string mode = "build", target = null, config = "Debug", file = null;
        var modPath = new List<string>();
        foreach (var a in args)
        {
            if (a.StartsWith("-target=")) target = a.Substring(8);
            else if (a.StartsWith("-config=")) config = a.Substring(8);
            else if (a.StartsWith("-modpath=")) modPath.AddRange(a.Substring(9).Trim('"').Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
            else if (a.StartsWith("-")) { if (a != "-check") mode = a.Substring(1); }
            else if (a.Trim() != "") file = a;
        }
        if (file == null)
        {
            // The checker's version line names its build, so the IDE replaces a junglembc2.exe copied from an older one.
            Console.WriteLine(check ? "Jungle background compiler (stand-in) V1.0 build " + typeof(Tools).Assembly.ManifestModule.ModuleVersionId : "TRANS monkey compiler V1.0 (stand-in)");
            if (!check) Console.WriteLine("Valid targets: " + string.Join(" ", Targets()));
            return 0;
        }
        if (!check) Console.WriteLine("TRANS monkey compiler V1.0 (stand-in)");
        file = FindFile(file);
        if (target != null && !Targets().Contains(target, StringComparer.OrdinalIgnoreCase))
        {
            Console.WriteLine("TRANS FAILED: Unrecognized target: " + target);
            return 1;
        }
        string build = Path.Combine(Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(file) + ".build", target ?? "");
        if (mode == "clean")
        {
            if (Directory.Exists(build)) Directory.Delete(build, true);
            Console.WriteLine("Cleaned " + build);
            return 0;
        }
        var program = new Program(check, modPath.Concat(new[] { Path.Combine(Root, "modules") }));
        try
        {
            Console.WriteLine("Parsing...");
            program.Load(file, null, 0);
            Console.WriteLine("Semanting...");
            program.Check();
            if (check) return 0;
            Console.WriteLine("Translating...");
            if (mode == "update") return 0;
            Directory.CreateDirectory(build);
            File.WriteAllLines(Path.Combine(build, "sources.txt"), program.Files);
            Console.WriteLine("Built " + Path.GetFileName(file) + " for " + target + " (" + config + ") in " + build);
        }
        catch (MonkeyError e)
        {
            Console.WriteLine(e.File + "<" + e.Line + "> : Error : " + e.Message);
            return 1;
        }
        if (mode != "run") return 0;
        try { program.Run(config.Equals("Debug", StringComparison.OrdinalIgnoreCase)); }
        catch (RuntimeError e)
        {
            Console.WriteLine("Monkey Runtime Error : " + e.Message);
            return 1;
        }
        return 0;
    }

    static string FindFile(string file)
    {
        if (File.Exists(file)) return Path.GetFullPath(file);
        string slashed = file.Replace('\\', '/');
        return File.Exists(slashed) ? Path.GetFullPath(slashed) : file;
    }

    static IEnumerable<string> Targets()
    {
        string dir = Path.Combine(Root, "targets");
        return Directory.Exists(dir) ? Directory.GetDirectories(dir).Select(Path.GetFileName).OrderBy(t => t) : Enumerable.Empty<string>();
    }

    // makedocs: one HTML page a module with its documented declarations, a Home page and an index.
    static int MakeDocs()
    {
        string html = Path.Combine(Root, "docs", "html");
        Directory.CreateDirectory(html);
        var folders = new List<string> { Path.Combine(Root, "modules") };
        folders.AddRange((Environment.GetEnvironmentVariable("MODPATH") ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
        var home = new StringBuilder("<html><body><h1>Modules</h1><ul>\n");
        var index = new StringBuilder();
        foreach (var folder in folders.Where(Directory.Exists))
            foreach (var src in Directory.GetFiles(folder, "*.monkey", SearchOption.AllDirectories).OrderBy(f => f))
            {
                string module = src.Substring(folder.Length + 1, src.Length - folder.Length - 8).Replace('/', '.').Replace('\\', '.');
                Console.WriteLine("Making docs: " + module);
                var page = new StringBuilder("<html><body><h1>Module " + module + "</h1>\n");
                var doc = new List<string>();
                bool inDoc = false;
                foreach (var raw in File.ReadAllLines(src))
                {
                    string line = raw.Trim();
                    if (inDoc) { if (line.StartsWith("#end", StringComparison.OrdinalIgnoreCase)) inDoc = false; else doc.Add(line); continue; }
                    if (line.StartsWith("#rem", StringComparison.OrdinalIgnoreCase) && line.Length > 5) { inDoc = true; doc.Clear(); continue; }
                    var words = line.Split(new[] { ' ', '\t', ':', '(', '<' }, StringSplitOptions.RemoveEmptyEntries);
                    if (doc.Count > 0 && words.Length > 1 && new[] { "Class", "Function", "Method", "Global", "Const", "Field", "Interface" }.Contains(words[0], StringComparer.OrdinalIgnoreCase))
                    {
                        page.Append("<h2 id=\"" + words[1] + "\">" + System.Net.WebUtility.HtmlEncode(line) + "</h2>\n<p>" + System.Net.WebUtility.HtmlEncode(string.Join(" ", doc)) + "</p>\n");
                        index.Append(words[1] + ":" + module + ".html#" + words[1] + "\n");
                    }
                    if (line != "") doc.Clear();
                }
                File.WriteAllText(Path.Combine(html, module + ".html"), page + "</body></html>\n");
                home.Append("<li><a href=\"" + module + ".html\">" + module + "</a></li>\n");
            }
        File.WriteAllText(Path.Combine(html, "Home.html"), home + "</ul></body></html>\n");
        File.WriteAllText(Path.Combine(html, "index.txt"), index.ToString());
        Console.WriteLine("Done.");
        return 0;
    }
}

class Program
{
    static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
        "Strict", "Import", "Class", "Interface", "Extends", "Implements", "Function", "Method", "Field", "Local", "Global",
        "Const", "If", "Then", "Else", "ElseIf", "End", "EndIf", "For", "To", "Until", "Step", "Next", "Eachin", "While", "Wend",
        "Repeat", "Forever", "Select", "Case", "Default", "Return", "Exit", "Continue", "New", "Self", "Super", "Null", "True",
        "False", "Not", "And", "Or", "Mod", "Shl", "Shr", "Print", "Error", "Abstract", "Final", "Extern", "Public", "Private",
        "Property", "Module", "Inline", "Int", "Float", "String", "Bool", "Object", "Void", "Array", "Try", "Catch", "Throw",
        "Throwable", "Alias", "Include", "DebugLog", "DebugStop" };

    readonly bool check;
    readonly List<string> modDirs;
    public readonly List<string> Files = new List<string>();
    readonly List<Stmt> stmts = new List<Stmt>();
    readonly HashSet<string> declared = new HashSet<string>();

    public Program(bool check, IEnumerable<string> modDirs) { this.check = check; this.modDirs = modDirs.Where(Directory.Exists).ToList(); }

    public void Load(string file, string fromFile, int fromLine)
    {
        file = Path.GetFullPath(file);
        if (Files.Contains(file)) return;
        if (!File.Exists(file)) throw new MonkeyError(fromFile ?? file, fromLine, "File '" + file + "' not found.");
        Files.Add(file);
        string read = file;
        if (check)
        {   // the IDE answers with the path of an unsaved copy, or an empty line to read the file itself
            Console.Write("Redirect|" + file + ">");
            Console.Out.Flush();
            string answer = Console.ReadLine();
            if (!string.IsNullOrEmpty(answer)) read = answer.Trim();
        }
        var mine = Tokenize(file, File.ReadAllLines(read));
        if (fromFile == null && Files.Count == 1) Import("monkey", file, 0, true);
        foreach (var s in mine.Where(s => s.Is("Import") && s.Toks.Count > 1 && s.Toks[1].Kind == 'i'))
            Import(string.Concat(s.Toks.Skip(1).Select(t => t.Text)), file, s.Line, false);
        stmts.AddRange(mine);
    }

    void Import(string module, string fromFile, int line, bool optional)
    {
        string rel = module.Replace('.', '/');
        var dirs = new[] { Path.GetDirectoryName(fromFile) }.Concat(modDirs);
        foreach (var dir in dirs)
            foreach (var candidate in new[] { rel + ".monkey", rel + "/" + Path.GetFileName(rel) + ".monkey" })
                if (File.Exists(Path.Combine(dir, candidate))) { Load(Path.Combine(dir, candidate), fromFile, line); return; }
        if (!optional) throw new MonkeyError(fromFile, line, "Module '" + module + "' not found.");
    }

    static List<Stmt> Tokenize(string file, string[] lines)
    {
        var result = new List<Stmt>();
        int skip = 0;
        for (int n = 0; n < lines.Length; n++)
        {
            string line = lines[n].Trim();
            if (line.StartsWith("#"))
            {
                string word = line.Substring(1).Split(' ', '\t')[0].ToLowerInvariant();
                if (word == "rem" || (skip > 0 && word == "if")) skip++;
                else if (word == "end" && skip > 0) skip--;
                continue;
            }
            if (skip > 0) continue;
            var toks = new List<Tok>();
            for (int i = 0; i < line.Length;)
            {
                char c = line[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '\'') break;
                int start = i;
                if (char.IsLetter(c) || c == '_')
                {
                    while (i < line.Length && (char.IsLetterOrDigit(line[i]) || line[i] == '_')) i++;
                    toks.Add(new Tok(line.Substring(start, i - start), 'i'));
                    if (i < line.Length && "$%#?".IndexOf(line[i]) >= 0 && !(i + 1 < line.Length && line[i + 1] == '=')) i++;
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < line.Length && char.IsDigit(line[i + 1])))
                {
                    while (i < line.Length && (char.IsDigit(line[i]) || line[i] == '.')) i++;
                    toks.Add(new Tok(line.Substring(start, i - start), 'n'));
                }
                else if (c == '"')
                {
                    int close = line.IndexOf('"', i + 1);
                    if (close < 0) throw new MonkeyError(file, n + 1, "Expecting '\"'.");
                    toks.Add(new Tok(line.Substring(i + 1, close - i - 1).Replace("~q", "\"").Replace("~n", "\n").Replace("~t", "\t").Replace("~~", "~"), 's'));
                    i = close + 1;
                }
                else if (c == ';') { if (toks.Count > 0) result.Add(new Stmt(file, n + 1, toks)); toks = new List<Tok>(); i++; }
                else
                {
                    string two = i + 1 < line.Length ? line.Substring(i, 2) : "";
                    string op = new[] { "<>", "<=", ">=", ":=", "+=", "-=", "*=", "/=" }.Contains(two) ? two : c.ToString();
                    toks.Add(new Tok(op, 'o'));
                    i += op.Length;
                }
            }
            if (toks.Count > 0) result.Add(new Stmt(file, n + 1, toks));
        }
        if (skip > 0) throw new MonkeyError(file, lines.Length, "Missing '#End' for '#Rem'.");
        return result;
    }

    // Blocks: every opener needs its closer, in the same file.
    public void Check()
    {
        var open = new Stack<int>();
        string lastFile = null;
        for (int i = 0; i < stmts.Count; i++)
        {
            var s = stmts[i];
            if (s.File != lastFile) { Unclosed(open); lastFile = s.File; }
            string kind = Opens(s, open.Count > 0 ? stmts[open.Peek()] : null);
            if (kind != null) { open.Push(i); continue; }
            string closes = Closes(s);
            if (closes == null) continue;
            if (open.Count == 0) throw new MonkeyError(s.File, s.Line, "Syntax error - unexpected '" + string.Join(" ", s.Toks.Take(2)) + "'.");
            var opener = stmts[open.Peek()];
            string want = BlockKind(opener);
            if (closes != "End" && !string.Equals(closes, want, StringComparison.OrdinalIgnoreCase))
                throw new MonkeyError(s.File, s.Line, "Syntax error - '" + string.Join(" ", s.Toks.Take(2)) + "' does not close the '" + want + "' block opened at line " + opener.Line + ".");
            opener.Match = i;
            open.Pop();
        }
        Unclosed(open);
        foreach (var s in stmts) Declare(s);
        foreach (var s in stmts.Where(s => !s.Is("Import") && !s.Is("Strict")))
            for (int i = 0; i < s.Toks.Count; i++)
            {
                var t = s.Toks[i];
                if (t.Kind != 'i' || Keywords.Contains(t.Text) || declared.Contains(t.Text)) continue;
                if (i > 0 && s.Toks[i - 1].Text == ".") continue;
                throw new MonkeyError(s.File, s.Line, "Identifier '" + t.Text + "' not found.");
            }
    }

    void Unclosed(Stack<int> open)
    {
        if (open.Count == 0) return;
        var s = stmts[open.Peek()];
        throw new MonkeyError(s.File, s.Line, "Missing 'End' for the '" + BlockKind(s) + "' block.");
    }

    static string BlockKind(Stmt s)
    {
        string k = s.Toks.First(t => t.Kind == 'i' && !t.Is("Public") && !t.Is("Private")).Text;
        k = char.ToUpperInvariant(k[0]) + k.Substring(1).ToLowerInvariant();
        return k == "For" ? "Next" : k == "While" ? "Wend" : k == "Repeat" ? "Until" : k;
    }

    static string Opens(Stmt s, Stmt parent)
    {
        var t = s.Toks;
        if (s.Is("Class") || s.Is("Interface") || s.Is("Select") || s.Is("For") || s.Is("While") || s.Is("Repeat")) return t[0].Text;
        if (s.Is("Function") || s.Is("Method"))
            return t.Any(x => x.Is("Abstract")) || (parent != null && parent.Is("Interface")) ? null : t[0].Text;
        if (s.Is("If"))
        {
            int then = t.FindIndex(x => x.Is("Then"));
            return then >= 0 && then < t.Count - 1 ? null : "If";
        }
        return null;
    }

    static string Closes(Stmt s)
    {
        if (s.Is("Next")) return "Next";
        if (s.Is("Wend")) return "Wend";
        if (s.Is("Until") || s.Is("Forever")) return "Until";
        if (s.Is("EndIf")) return "If";
        if (s.Is("End"))
        {
            if (s.Toks.Count == 1) return "End";
            string k = s.Toks[1].Text;
            return k.Equals("While", StringComparison.OrdinalIgnoreCase) ? "Wend" : char.ToUpperInvariant(k[0]) + k.Substring(1).ToLowerInvariant();
        }
        return null;
    }

    // Names a statement declares: classes and their type parameters, functions and their
    // parameters, fields, locals, globals, constants and caught exceptions.
    void Declare(Stmt s)
    {
        var t = s.Toks;
        int i = 0;
        while (i < t.Count && (t[i].Is("Public") || t[i].Is("Private") || t[i].Is("For"))) i++;
        if (i >= t.Count - 1) return;
        string w = t[i].Text.ToLowerInvariant();
        if (w == "class" || w == "interface" || w == "function" || w == "method")
        {
            declared.Add(t[i + 1].Text);
            int depth = 0;
            for (int j = i + 2; j < t.Count; j++)
            {
                if (t[j].Text == "(" || t[j].Text == "<") depth++;
                else if (t[j].Text == ")" || t[j].Text == ">") depth--;
                else if (depth > 0 && t[j].Kind == 'i' && (t[j - 1].Text == "(" || t[j - 1].Text == "," || t[j - 1].Text == "<")) declared.Add(t[j].Text);
            }
        }
        else if (w == "local" || w == "global" || w == "field" || w == "const" || w == "catch")
        {
            int depth = 0;
            for (int j = i + 1; j < t.Count; j++)
            {
                if (t[j].Text == "(" || t[j].Text == "[") depth++;
                else if (t[j].Text == ")" || t[j].Text == "]") depth--;
                else if (depth == 0 && t[j].Kind == 'i' && (j == i + 1 || t[j - 1].Text == ",")) declared.Add(t[j].Text);
            }
        }
    }

    // ---- run mode: interprets Main and the plain functions it calls ----

    readonly List<Dictionary<string, object>> frames = new List<Dictionary<string, object>>();
    readonly Dictionary<string, object> globals = new Dictionary<string, object>();
    class ReturnSignal : Exception { public object Value; }
    class LoopSignal : Exception { public bool Exit; }

    public void Run(bool debug)
    {
        for (int i = 0; i < stmts.Count; i++)
            if (stmts[i].Is("Global")) { frames.Add(globals); Exec(i, i + 1); frames.RemoveAt(frames.Count - 1); }
        this.debug = debug;
        Call("Main", new List<object>());
        Console.Out.Flush();
    }

    int FindFunction(string name)
    {
        for (int i = 0; i < stmts.Count; i++)
        {
            var s = stmts[i];
            if (s.Is("Class") || s.Is("Interface")) { i = s.Match; continue; }
            if (s.Is("Function") && s.Toks.Count > 1 && s.Toks[1].Text == name) return i;
        }
        return -1;
    }

    object Call(string name, List<object> args)
    {
        int f = FindFunction(name);
        if (f < 0) return null;
        var frame = new Dictionary<string, object>();
        var t = stmts[f].Toks;
        int arg = 0, depth = 0;
        for (int j = 2; j < t.Count; j++)
        {
            if (t[j].Text == "(") depth++;
            else if (t[j].Text == ")") depth--;
            else if (depth == 1 && t[j].Kind == 'i' && (t[j - 1].Text == "(" || t[j - 1].Text == ","))
                frame[t[j].Text] = arg < args.Count ? args[arg++] : null;
        }
        frames.Add(frame); callers.Add(stmts[f]); at.Add(stmts[f]);
        try { Exec(f + 1, stmts[f].Match); return null; }
        catch (ReturnSignal r) { return r.Value; }
        finally { frames.RemoveAt(frames.Count - 1); callers.RemoveAt(callers.Count - 1); at.RemoveAt(at.Count - 1); }
    }

    // Debug configuration: at a DebugStop, and at each step asked for, the call stack goes to stderr as the
    // IDE's debugger reads it: "{{~~file<line>", then for each frame, innermost first, "+Function;file<line>"
    // and its locals as name=value, then an empty line. A line on stdin says how to go on: r runs to the
    // next DebugStop, s steps over (next statement of this or an outer function), e steps into (the very
    // next statement), l steps out (the next statement after this function returns).
    bool debug;
    char stepping = 'r';
    int stepDepth;
    readonly List<Stmt> callers = new List<Stmt>(), at = new List<Stmt>();

    void Pause(Stmt s)
    {
        at[at.Count - 1] = s;
        if (!s.Is("DebugStop") && !(stepping == 'e' || (stepping == 's' && frames.Count <= stepDepth) || (stepping == 'l' && frames.Count < stepDepth))) return;
        var dump = new StringBuilder("{{~~" + s.File + "<" + s.Line + ">\r\n");
        for (int f = frames.Count - 1; f >= 0; f--)
        {
            dump.Append("+" + callers[f].Toks[1].Text + ";" + at[f].File + "<" + at[f].Line + ">\r\n");
            foreach (var v in frames[f]) dump.Append(v.Key + "=" + (v.Value is string ? "\"" + v.Value + "\"" : Str(v.Value)) + "\r\n");
        }
        Console.Out.Flush();
        Console.Error.Write(dump + "\r\n");
        Console.Error.Flush();
        for (string answer; (answer = Console.ReadLine()) != null;)
            if (answer.Trim().Length == 1 && "rsel".Contains(answer.Trim()))
            {
                stepping = answer.Trim()[0];
                stepDepth = frames.Count;
                return;
            }
        stepping = 'r'; // input closed: run on
    }

    void Exec(int from, int to)
    {
        for (int i = from; i < to; i++)
        {
            var s = stmts[i];
            var t = s.Toks;
            if (debug) Pause(s);
            if (s.Is("If"))
            {
                int then = t.FindIndex(x => x.Is("Then"));
                if (s.Match < 0)
                {   // one-line If: If cond Then statement
                    if (Truth(Eval(t.GetRange(1, then - 1)))) ExecTokens(s, t.GetRange(then + 1, t.Count - then - 1));
                    continue;
                }
                int start = i; bool done = false;
                var cond = t.GetRange(1, (then < 0 ? t.Count : then) - 1);
                for (int j = i + 1; j <= s.Match; j++)
                {
                    var b = stmts[j];
                    if (b.Match > j) { j = b.Match; continue; }
                    bool branch = j == s.Match || b.Is("Else") || b.Is("ElseIf");
                    if (!branch) continue;
                    if (!done && (cond == null || Truth(Eval(cond)))) { Exec(start + 1, j); done = true; }
                    start = j;
                    cond = b.Is("ElseIf") || (b.Is("Else") && b.Toks.Count > 1 && b.Toks[1].Is("If"))
                        ? b.Toks.Skip(b.Is("ElseIf") ? 1 : 2).TakeWhile(x => !x.Is("Then")).ToList() : null;
                }
                i = s.Match;
            }
            else if (s.Is("For"))
            {
                int k = t.FindIndex(x => x.Is("To") || x.Is("Until")), st = t.FindIndex(x => x.Is("Step"));
                int eq = t.FindIndex(x => x.Text == "=" || x.Text == ":=");
                string v = t[t[1].Is("Local") ? 2 : 1].Text;
                Assign(v, Eval(t.GetRange(eq + 1, k - eq - 1)), t[1].Is("Local"));
                object step = st > 0 ? Eval(t.GetRange(st + 1, t.Count - st - 1)) : 1L;
                bool until = t[k].Is("Until");
                while (true)
                {
                    var limit = Eval(t.GetRange(k + 1, (st > 0 ? st : t.Count) - k - 1));
                    int c = Compare(Lookup(v), limit) * Math.Sign(ToDouble(step));
                    if (c > 0 || (until && c == 0)) break;
                    if (!Loop(i + 1, s.Match)) break;
                    Assign(v, Arith("+", Lookup(v), step), false);
                }
                i = s.Match;
            }
            else if (s.Is("While"))
            {
                while (Truth(Eval(t.Skip(1).ToList())) && Loop(i + 1, s.Match)) { }
                i = s.Match;
            }
            else if (s.Is("Repeat"))
            {
                var end = stmts[s.Match];
                while (Loop(i + 1, s.Match) && !(end.Is("Until") && Truth(Eval(end.Toks.Skip(1).ToList())))) { }
                i = s.Match;
            }
            else if (s.Is("Select") || s.Is("Class") || s.Is("Function") || s.Is("Method") || s.Is("Interface")) i = Math.Max(i, s.Match);
            else ExecTokens(s, t);
        }
    }

    bool Loop(int from, int to)
    {
        try { Exec(from, to); return true; }
        catch (LoopSignal l) { return !l.Exit; }
    }

    void ExecTokens(Stmt s, List<Tok> t)
    {
        if (t.Count == 0) return;
        if (t[0].Is("Print")) { Console.WriteLine(Str(t.Count > 1 ? Eval(t.Skip(1).ToList()) : "")); return; }
        if (t[0].Is("Error")) throw new RuntimeError(Str(Eval(t.Skip(1).ToList())));
        if (t[0].Is("Return")) throw new ReturnSignal { Value = t.Count > 1 ? Eval(t.Skip(1).ToList()) : null };
        if (t[0].Is("Exit") || t[0].Is("Continue")) throw new LoopSignal { Exit = t[0].Is("Exit") };
        if (t[0].Is("Local") || t[0].Is("Global") || t[0].Is("Const"))
        {
            foreach (var part in Split(t.Skip(1).ToList()))
            {
                int eq = part.FindIndex(x => x.Text == "=" || x.Text == ":=");
                Assign(part[0].Text, eq > 0 ? Eval(part.Skip(eq + 1).ToList()) : 0L, true);
            }
            return;
        }
        int op = t.FindIndex(x => x.Kind == 'o' && (x.Text == "=" || x.Text.Length == 2 && x.Text[1] == '='));
        if (t[0].Kind == 'i' && op == 1)
        {
            var value = Eval(t.Skip(2).ToList());
            Assign(t[0].Text, t[1].Text == "=" ? value : Arith(t[1].Text.Substring(0, 1), Lookup(t[0].Text), value), false);
            return;
        }
        if (t[0].Kind == 'i' && FindFunction(t[0].Text) >= 0) Eval(t);
    }

    static List<List<Tok>> Split(List<Tok> t)
    {
        var parts = new List<List<Tok>> { new List<Tok>() };
        int depth = 0;
        foreach (var x in t)
        {
            if (x.Text == "(") depth++; else if (x.Text == ")") depth--;
            if (depth == 0 && x.Text == ",") parts.Add(new List<Tok>()); else parts[parts.Count - 1].Add(x);
        }
        return parts.Where(p => p.Count > 0).ToList();
    }

    void Assign(string name, object value, bool local)
    {
        var frame = frames[frames.Count - 1];
        if (!local) foreach (var f in Enumerable.Reverse(frames).Concat(new[] { globals })) if (f.ContainsKey(name)) { frame = f; break; }
        frame[name] = value;
    }

    object Lookup(string name)
    {
        foreach (var f in Enumerable.Reverse(frames).Concat(new[] { globals })) if (f.TryGetValue(name, out var v)) return v;
        if (string.Equals(name, "True", StringComparison.OrdinalIgnoreCase)) return true;
        if (string.Equals(name, "False", StringComparison.OrdinalIgnoreCase)) return false;
        return null;
    }

    // Expressions: Or, And, comparisons, + -, * / Mod, unary - and Not, literals, variables, calls.
    object Eval(List<Tok> t) { int p = 0; return Binary(t, ref p, 0); }

    static readonly string[][] Levels = { new[] { "Or" }, new[] { "And" }, new[] { "=", "<>", "<", ">", "<=", ">=" }, new[] { "+", "-" }, new[] { "*", "/", "Mod" } };

    object Binary(List<Tok> t, ref int p, int level)
    {
        if (level == Levels.Length) return Unary(t, ref p);
        var left = Binary(t, ref p, level + 1);
        while (p < t.Count && Levels[level].Contains(t[p].Text, StringComparer.OrdinalIgnoreCase))
        {
            string op = t[p++].Text;
            var right = Binary(t, ref p, level + 1);
            left = level == 0 ? Truth(left) || Truth(right) : level == 1 ? Truth(left) && Truth(right)
                 : level == 2 ? (object)CompareOp(op, Compare(left, right)) : Arith(op, left, right);
        }
        return left;
    }

    object Unary(List<Tok> t, ref int p)
    {
        if (p >= t.Count) return null;
        var x = t[p++];
        if (x.Text == "-") return Arith("-", 0L, Unary(t, ref p));
        if (x.Is("Not")) return !Truth(Unary(t, ref p));
        if (x.Text == "(") { var v = Binary(t, ref p, 0); p++; return v; }
        if (x.Kind == 's') return x.Text;
        if (x.Kind == 'n') return x.Text.Contains(".") ? (object)double.Parse(x.Text, CultureInfo.InvariantCulture) : long.Parse(x.Text);
        if (p < t.Count && t[p].Text == "(" && FindFunction(x.Text) >= 0)
        {
            p++;
            var args = new List<object>();
            while (p < t.Count && t[p].Text != ")") { args.Add(Binary(t, ref p, 0)); if (p < t.Count && t[p].Text == ",") p++; }
            p++;
            return Call(x.Text, args);
        }
        return Lookup(x.Text);
    }

    static bool CompareOp(string op, int c) =>
        op == "=" ? c == 0 : op == "<>" ? c != 0 : op == "<" ? c < 0 : op == ">" ? c > 0 : op == "<=" ? c <= 0 : c >= 0;

    static int Compare(object a, object b) =>
        a is string || b is string ? string.CompareOrdinal(Str(a), Str(b)) : ToDouble(a).CompareTo(ToDouble(b));

    static object Arith(string op, object a, object b)
    {
        if (op == "+" && (a is string || b is string)) return Str(a) + Str(b);
        if ((op == "/" || op.Equals("Mod", StringComparison.OrdinalIgnoreCase)) && ToDouble(b) == 0 && !(a is double || b is double))
            throw new RuntimeError("Integer division by zero");
        if (a is double || b is double)
        {
            double x = ToDouble(a), y = ToDouble(b);
            return op == "+" ? x + y : op == "-" ? x - y : op == "*" ? x * y : op == "/" ? x / y : x % y;
        }
        long i = (long)ToDouble(a), j = (long)ToDouble(b);
        return op == "+" ? i + j : op == "-" ? i - j : op == "*" ? i * j : op == "/" ? i / j : i % j;
    }

    static double ToDouble(object v) => v is bool b ? (b ? 1 : 0) : v is string s ? double.Parse(s, CultureInfo.InvariantCulture) : v == null ? 0 : Convert.ToDouble(v);
    static bool Truth(object v) => v is bool b ? b : v is string s ? s != "" : v != null && ToDouble(v) != 0;
    static string Str(object v) => v is double d ? d.ToString("0.0#####", CultureInfo.InvariantCulture) : v is bool b ? (b ? "1" : "0") : Convert.ToString(v, CultureInfo.InvariantCulture) ?? "";
}
