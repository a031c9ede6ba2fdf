// Stand-in for the CAD program's command table and LISP function table (not rebuilt here): what a
// plug-in registers through the API, and how a typed command or LISP call reaches it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate void CommandFunction();

    [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
    public delegate int LispFunction();

    public sealed class RegisteredCommand
    {
        public string Group, GlobalName, LocalName;
        public int Flags;
        public IntPtr Function;
    }

    /// <summary>The LISP value types of a result buffer.</summary>
    internal enum Rt : short
    {
        None = 5000, Double = 5001, Point2d = 5002, Int16 = 5003, Angle = 5004, Text = 5005, ObjectId = 5006,
        Orientation = 5008, Point3d = 5009, Int32 = 5010, Void = 5014, ListBegin = 5016, ListEnd = 5017, Nil = 5019, T_atom = 5021
    }

    public static unsafe class CommandTable
    {
        public const int Session = 0x200000, NoInternalLock = 0x020000, DocReadLock = 0x080000, DocExclusiveLock = 0x100000;

        private static readonly List<RegisteredCommand> s_commands = new List<RegisteredCommand>();
        private static readonly Dictionary<string, short> s_lispNames = new Dictionary<string, short>(StringComparer.OrdinalIgnoreCase);
        private static readonly Dictionary<short, IntPtr> s_lispFunctions = new Dictionary<short, IntPtr>();
        private static TypedValue[] s_args;
        private static IntPtr s_argBuffer;

        public static IEnumerable<RegisteredCommand> Commands => s_commands;

        /// <summary>The value the running LISP function returned, or null when it returned nothing.</summary>
        public static TypedValue[] LispResult { get; private set; }

        public static void Add(string group, string global, string local, int flags, IntPtr function)
        {
            s_commands.RemoveAll(c => string.Equals(c.GlobalName, global, StringComparison.OrdinalIgnoreCase));
            s_commands.Add(new RegisteredCommand { Group = group, GlobalName = global, LocalName = local ?? global, Flags = flags, Function = function });
        }

        public static void RemoveGroup(string group)
        {
            s_commands.RemoveAll(c => string.Equals(c.Group, group, StringComparison.OrdinalIgnoreCase));
        }

        public static RegisteredCommand Find(string name)
        {
            string n = name.TrimStart('_', '.');
            return s_commands.FirstOrDefault(c =>
                (!name.StartsWith("_", StringComparison.Ordinal) && string.Equals(c.LocalName, n, StringComparison.OrdinalIgnoreCase))
                || string.Equals(c.GlobalName, n, StringComparison.OrdinalIgnoreCase));
        }

        public static void Defun(string name, short funcNumber) { s_lispNames[name] = funcNumber; }

        public static void Undef(string name, short funcNumber)
        {
            short n;
            if (s_lispNames.TryGetValue(name, out n) && n == funcNumber)
                s_lispNames.Remove(name);
        }

        public static void RegFunc(IntPtr function, short funcNumber) { s_lispFunctions[funcNumber] = function; }

        public static bool IsLispFunction(string name) => s_lispNames.ContainsKey(name);

        /// <summary>
        /// Runs a registered command in the current document: the editor reactors hear that it
        /// starts and how it ends; the document is locked for it unless the command says not to.
        /// </summary>
        public static void Run(RegisteredCommand command)
        {
            HostDocument doc = DocManager.Current;
            string name = command.GlobalName.ToUpperInvariant();
            Reactors.EachEditor(doc, (r, v) => DocManager.CallString(((ZcEditorReactorVtbl*)v)->commandWillStart, r, name));
            bool locked = doc != null && (command.Flags & (Session | NoInternalLock)) == 0
                && DocManager.Lock(doc, (command.Flags & DocReadLock) != 0 ? ZcAp.DocLockMode.kRead
                    : (command.Flags & DocExclusiveLock) != 0 ? ZcAp.DocLockMode.kXWrite : ZcAp.DocLockMode.kWrite, name);
            CommandLine.Cancelled = false;
            try
            {
                Call(command.Function, typeof(CommandFunction));
            }
            finally
            {
                if (locked && DocManager.Documents.Contains(doc))
                    DocManager.Unlock(doc, name);
            }
            HostDocument now = DocManager.Documents.Contains(doc) ? doc : null;
            if (CommandLine.Cancelled)
                Reactors.EachEditor(now, (r, v) => DocManager.CallString(((ZcEditorReactorVtbl*)v)->commandCancelled, r, name));
            else
                Reactors.EachEditor(now, (r, v) => DocManager.CallString(((ZcEditorReactorVtbl*)v)->commandEnded, r, name));
        }

        /// <summary>
        /// Runs one of the program's own commands with the same notifications; a command that
        /// throws is reported as failed and on the command line.
        /// </summary>
        public static void RunBuiltIn(string name, Action body)
        {
            HostDocument doc = DocManager.Current;
            name = name.ToUpperInvariant();
            Reactors.EachEditor(doc, (r, v) => DocManager.CallString(((ZcEditorReactorVtbl*)v)->commandWillStart, r, name));
            CommandLine.Cancelled = false;
            string outcome = "ended";
            try
            {
                body();
                if (CommandLine.Cancelled)
                    outcome = "cancelled";
            }
            catch (System.Exception e) when (!(e is OutOfMemoryException))
            {
                outcome = "failed";
                CommandLine.Write(name + " failed: " + e.Message + Environment.NewLine);
            }
            HostDocument now = DocManager.Documents.Contains(doc) ? doc : DocManager.Current;
            Reactors.EachEditor(now, (r, v) => DocManager.CallString(
                outcome == "failed" ? ((ZcEditorReactorVtbl*)v)->commandFailed
                : outcome == "cancelled" ? ((ZcEditorReactorVtbl*)v)->commandCancelled
                : ((ZcEditorReactorVtbl*)v)->commandEnded, r, name));
        }

        /// <summary>
        /// Calls a function the API handed over as a native pointer. Under Mono the pointer of a
        /// managed delegate gives that delegate back, whatever delegate type is asked for, so the
        /// call does not depend on the type.
        /// </summary>
        public static object Call(IntPtr function, Type shape)
        {
            return Marshal.GetDelegateForFunctionPointer(function, shape).DynamicInvoke();
        }

        /// <summary>Tells the editor reactors that a typed name is no command.</summary>
        public static void Unknown(string name)
        {
            Reactors.EachEditor(DocManager.Current, (r, v) =>
            {
                var f = (delegate*<void*, char*, void*, void>)((ZcEditorReactorVtbl*)v)->unknownCommand;
                if (f != null)
                    fixed (char* s = name) f(r.ToPointer(), s, null);
            });
        }

        /// <summary>Calls a LISP function with its arguments; returns its value, or null for none.</summary>
        public static TypedValue[] CallLisp(string expression, string name, TypedValue[] args)
        {
            HostDocument doc = DocManager.Current;
            Reactors.EachEditor(doc, (r, v) => DocManager.CallString(((ZcEditorReactorVtbl*)v)->lispWillStart, r, expression));
            s_args = args;
            LispResult = null;
            CommandLine.Cancelled = false;
            try
            {
                IntPtr fn;
                if (!s_lispFunctions.TryGetValue(s_lispNames[name], out fn))
                    throw new InvalidOperationException("no function registered for " + name);
                Call(fn, typeof(LispFunction));
            }
            finally
            {
                s_args = null;
                if (s_argBuffer != IntPtr.Zero)
                    Marshaler.FreeResbuf(s_argBuffer);
                s_argBuffer = IntPtr.Zero;
            }
            if (CommandLine.Cancelled)
                Reactors.EachEditor(doc, (r, v) => { var f = (delegate*<void*, void>)((ZcEditorReactorVtbl*)v)->lispCancelled; if (f != null) f(r.ToPointer()); });
            else
                Reactors.EachEditor(doc, (r, v) => { var f = (delegate*<void*, void>)((ZcEditorReactorVtbl*)v)->lispEnded; if (f != null) f(r.ToPointer()); });
            return LispResult;
        }

        /// <summary>The arguments of the running LISP function as a result-buffer chain the host owns.</summary>
        internal static resbuf* GetArgs()
        {
            if (s_args == null || s_args.Length == 0)
                return null;
            if (s_argBuffer == IntPtr.Zero)
                s_argBuffer = Marshaler.TypedValuesToResbuf(s_args);
            return (resbuf*)s_argBuffer;
        }

        internal static void SetResult(resbuf* value) { LispResult = Marshaler.ResbufToTypedValues((IntPtr)value); }
        internal static void SetResult(TypedValue value) { LispResult = new[] { value }; }

        /// <summary>Reads the arguments of a typed LISP call: numbers, strings, quoted point lists, nil and T.</summary>
        public static TypedValue[] ParseArguments(string text)
        {
            List<TypedValue> values = new List<TypedValue>();
            int i = 0;
            while (i < text.Length)
            {
                char ch = text[i];
                if (char.IsWhiteSpace(ch)) { i++; continue; }
                if (ch == '"')
                {
                    int end = text.IndexOf('"', i + 1);
                    if (end < 0) end = text.Length;
                    values.Add(new TypedValue((int)Rt.Text, text.Substring(i + 1, end - i - 1)));
                    i = end + 1;
                }
                else if (ch == '\'' || ch == '(')
                {
                    int open = text.IndexOf('(', i), close = text.IndexOf(')', open);
                    if (close < 0) close = text.Length;
                    TypedValue[] items = ParseArguments(text.Substring(open + 1, close - open - 1));
                    if ((items.Length == 2 || items.Length == 3) && items.All(t => t.Value is double || t.Value is int))
                    {
                        double[] c = items.Select(t => Convert.ToDouble(t.Value, CultureInfo.InvariantCulture)).ToArray();
                        values.Add(c.Length == 2 ? new TypedValue((int)Rt.Point2d, new Point2d(c[0], c[1]))
                                                 : new TypedValue((int)Rt.Point3d, new Point3d(c[0], c[1], c[2])));
                    }
                    else
                    {
                        values.Add(new TypedValue((int)Rt.ListBegin));
                        values.AddRange(items);
                        values.Add(new TypedValue((int)Rt.ListEnd));
                    }
                    i = close + 1;
                }
                else
                {
                    int end = i;
                    while (end < text.Length && !char.IsWhiteSpace(text[end]) && text[end] != '(' && text[end] != '"') end++;
                    string word = text.Substring(i, end - i);
                    int n;
                    double d;
                    if (string.Equals(word, "nil", StringComparison.OrdinalIgnoreCase))
                        values.Add(new TypedValue((int)Rt.Nil));
                    else if (string.Equals(word, "T", StringComparison.OrdinalIgnoreCase))
                        values.Add(new TypedValue((int)Rt.T_atom));
                    else if (int.TryParse(word, NumberStyles.Integer, CultureInfo.InvariantCulture, out n))
                        values.Add(new TypedValue(n >= short.MinValue && n <= short.MaxValue ? (int)Rt.Int16 : (int)Rt.Int32, n));
                    else if (double.TryParse(word, NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                        values.Add(new TypedValue((int)Rt.Double, d));
                    else
                        values.Add(new TypedValue((int)Rt.Text, word));
                    i = end;
                }
            }
            return values.ToArray();
        }

        /// <summary>Writes a LISP value as the command line shows it.</summary>
        public static string Format(TypedValue[] values)
        {
            if (values == null || values.Length == 0)
                return "nil";
            if (values.Length == 1)
                return Format(values[0]);
            StringBuilder sb = new StringBuilder();
            bool list = false;
            foreach (TypedValue v in values)
            {
                if (v.TypeCode == (short)Rt.ListBegin) { sb.Append(sb.Length == 0 || sb[sb.Length - 1] == '(' ? "(" : " ("); list = true; continue; }
                if (v.TypeCode == (short)Rt.ListEnd) { sb.Append(')'); continue; }
                if (sb.Length > 0 && sb[sb.Length - 1] != '(') sb.Append(' ');
                sb.Append(Format(v));
            }
            return list ? sb.ToString() : "(" + sb + ")";
        }

        private static string Format(TypedValue v)
        {
            switch ((Rt)v.TypeCode)
            {
                case Rt.Nil: case Rt.Void: case Rt.None: return "nil";
                case Rt.T_atom: return "T";
                case Rt.Text: return "\"" + v.Value + "\"";
                case Rt.Double: case Rt.Angle: case Rt.Orientation:
                    return Convert.ToDouble(v.Value).ToString("0.0#####", CultureInfo.InvariantCulture);
                case Rt.Point3d:
                    Point3d p = (Point3d)v.Value;
                    return "(" + Format(new TypedValue(5001, p.X)) + " " + Format(new TypedValue(5001, p.Y)) + " " + Format(new TypedValue(5001, p.Z)) + ")";
                case Rt.Point2d:
                    Point2d q = (Point2d)v.Value;
                    return "(" + Format(new TypedValue(5001, q.X)) + " " + Format(new TypedValue(5001, q.Y)) + ")";
                case Rt.ObjectId: return "<Entity name: " + v.Value + ">";
                default: return Convert.ToString(v.Value, CultureInfo.InvariantCulture);
            }
        }
    }
}
