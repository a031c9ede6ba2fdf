// Stand-in for the CAD program's system variables (not rebuilt here): a table of named values;
// a change is announced to the editor reactors before and after it is made.
using System;
using System.Collections.Generic;
using System.Globalization;
using EvnoTec.ZaldeLix.Geometry;

namespace ZaldeLix.Host
{
    public static unsafe class SysVars
    {
        private static readonly Dictionary<string, object> s_values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "CPROFILE", "<<Unnamed Profile>>" },
            { "CLAYER", "0" },
            { "CMDECHO", (short)1 },
            { "FILEDIA", (short)1 },
            { "OSMODE", (short)0 },
            { "LUNITS", (short)2 },
            { "LUPREC", (short)4 },
            { "AUNITS", (short)0 },
            { "AUPREC", (short)0 },
            { "ANGBASE", 0.0 },
            { "ANGDIR", (short)0 },
            { "USERI1", (short)0 },
            { "USERR1", 0.0 },
            { "USERS1", "" },
            { "LASTPOINT", new Point3d(0, 0, 0) },
        };

        /// <summary>Variables that only the program sets.</summary>
        private static readonly HashSet<string> s_readOnly = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "DWGNAME", "DWGPREFIX", "CPROFILE" };

        public static object Get(string name)
        {
            HostDocument doc = DocManager.Current;
            switch (name.ToUpperInvariant())
            {
                case "DWGNAME": return doc == null ? "" : System.IO.Path.GetFileName(doc.Name);
                case "DWGPREFIX": return doc == null ? "" : System.IO.Path.GetDirectoryName(doc.Name) + System.IO.Path.DirectorySeparatorChar;
                case "INSBASE": return doc?.Database.Insbase;
                case "UCSORG": return doc?.Database.Ucsorg;
            }
            object value;
            return s_values.TryGetValue(name, out value) ? value : null;
        }

        public static bool Exists(string name) => Get(name) != null;

        /// <summary>Sets a variable; false when it is unknown, read-only, or the value does not fit its type.</summary>
        public static bool Set(string name, object value)
        {
            object old;
            if (s_readOnly.Contains(name) || !s_values.TryGetValue(name, out old))
                return false;
            try
            {
                value = old is string ? Convert.ToString(value, CultureInfo.InvariantCulture)
                      : old is short ? Convert.ToInt16(value, CultureInfo.InvariantCulture)
                      : old is double ? Convert.ToDouble(value, CultureInfo.InvariantCulture)
                      : value is Point3d ? value : (object)null;
            }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException)
            {
                return false;
            }
            if (value == null)
                return false;
            string key = name.ToUpperInvariant();
            Reactors.EachEditor(null, (r, v) => DocManager.CallString(((ZcEditorReactorVtbl*)v)->sysVarWillChange, r, key));
            s_values[name] = value;
            Reactors.EachEditor(null, (r, v) =>
            {
                var f = (delegate*<void*, char*, bool, void>)((ZcEditorReactorVtbl*)v)->sysVarChanged;
                if (f != null)
                    fixed (char* s = key) f(r.ToPointer(), s, true);
            });
            return true;
        }

        /// <summary>Sets a variable from typed text, in the variable's own type.</summary>
        public static bool SetText(string name, string text)
        {
            object old = Get(name);
            if (old is Point3d)
            {
                try { return Set(name, EvnoTec.ZaldeLix.DatabaseServices.DrawingFile.ParsePoint(text)); }
                catch (FormatException) { return false; }
            }
            return Set(name, text);
        }
    }
}
