// Stand-in for the CAD program's sheet-set description (DSD) objects and its sheet-list file (not
// rebuilt here): a DSD and each of its sheets are managed records behind native blocks, and the
// sheet-list file is a plain text file of "KEY value" lines.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    /// <summary>Texts that a record hands out as native strings it owns until it is collected.</summary>
    public abstract unsafe class NativeTexts
    {
        private Dictionary<string, IntPtr> m_texts = new Dictionary<string, IntPtr>();

        ~NativeTexts()
        {
            foreach (IntPtr p in m_texts.Values)
                Marshal.FreeHGlobal(p);
        }

        /// <summary>A copy of the fields, with native strings of its own.</summary>
        protected T CopyFields<T>() where T : NativeTexts
        {
            T copy = (T)MemberwiseClone();
            copy.m_texts = new Dictionary<string, IntPtr>();
            return copy;
        }

        internal char* Text(string key, string value)
        {
            IntPtr p;
            if (m_texts.TryGetValue(key, out p))
            {
                if (new string((char*)p) == (value ?? ""))
                    return (char*)p;
                Marshal.FreeHGlobal(p);
            }
            m_texts[key] = p = Marshal.StringToHGlobalUni(value ?? "");
            return (char*)p;
        }
    }

    /// <summary>One sheet of a sheet list: a layout of a drawing.</summary>
    public sealed class DsdEntryRecord : NativeTexts
    {
        public string DwgName = "", Layout = "", Title = "", Nps = "", NpsSourceDwg = "";

        public DsdEntryRecord Copy() => CopyFields<DsdEntryRecord>();

        /// <summary>The entry behind a native entry slot (whose first slot holds its GC handle).</summary>
        public static unsafe DsdEntryRecord From(ZcPlDSDEntry* entry) => (DsdEntryRecord)NativeBlock.Target((IntPtr)entry);
    }

    /// <summary>A sheet-set description: where and how to publish, and the sheets.</summary>
    public sealed class DsdRecord : NativeTexts
    {
        public string ProjectPath = "", DestinationName = "", Password = "", SheetSetName = "", SelectionSetName = "", CategoryName = "", LogFilePath = "";
        public ZcPlDSDEntry.SheetType SheetType = ZcPlDSDEntry.SheetType.kMultiDWF;
        public uint MajorVersion = 1, MinorVersion = 1, NoOfCopies = 1;
        public bool IsSheetSet, IsHomogeneous, PlotStampOn, IncludeLayerInfo, PromptForDwfName = true, PwdProtectPublishedDwf, PromptForPassword;
        public List<DsdEntryRecord> Entries = new List<DsdEntryRecord>();

        public DsdRecord Copy()
        {
            DsdRecord copy = CopyFields<DsdRecord>();
            copy.Entries = Entries.ConvertAll(e => e.Copy());
            return copy;
        }

        public static unsafe DsdRecord From(ZcPlDSDData* data) => (DsdRecord)NativeBlock.Target((IntPtr)data);

        public bool IsMultiSheet =>
            SheetType == ZcPlDSDEntry.SheetType.kMultiDWF || SheetType == ZcPlDSDEntry.SheetType.kMultiDWFx || SheetType == ZcPlDSDEntry.SheetType.kMultiPDF;

        /// <summary>The output file extension of the sheet type; the original device plots .plt files.</summary>
        public string Extension
        {
            get
            {
                switch (SheetType)
                {
                    case ZcPlDSDEntry.SheetType.kOriginalDevice: return ".plt";
                    case ZcPlDSDEntry.SheetType.kSingleDWFx:
                    case ZcPlDSDEntry.SheetType.kMultiDWFx: return ".dwfx";
                    case ZcPlDSDEntry.SheetType.kSinglePDF:
                    case ZcPlDSDEntry.SheetType.kMultiPDF: return ".pdf";
                    default: return ".dwf";
                }
            }
        }

        public const string Magic = "ZALDELIX-DSD";

        /// <summary>
        /// Reads a sheet-list file: a header line, then "DESTINATION file", "TYPE n", "PASSWORD text",
        /// "PROJECT path", "SHEETSET name", "COPIES n", "LOG file" and "SHEET drawing|layout|title"
        /// lines. Relative paths are taken from the file's folder.
        /// </summary>
        public static DsdRecord Read(string fileName)
        {
            string[] lines = File.ReadAllLines(fileName);
            if (lines.Length == 0 || !lines[0].StartsWith(Magic, StringComparison.Ordinal))
                throw new InvalidDataException("not a sheet list: " + fileName);
            string folder = Path.GetDirectoryName(Path.GetFullPath(fileName));
            DsdRecord dsd = new DsdRecord { ProjectPath = folder };
            for (int i = 1; i < lines.Length; i++)
            {
                string line = lines[i].Trim();
                int space = line.IndexOf(' ');
                if (space < 0)
                    continue;
                string value = line.Substring(space + 1).Trim();
                switch (line.Substring(0, space).ToUpperInvariant())
                {
                    case "DESTINATION": dsd.DestinationName = Path.Combine(folder, value); break;
                    case "TYPE": dsd.SheetType = (ZcPlDSDEntry.SheetType)int.Parse(value, CultureInfo.InvariantCulture); break;
                    case "PASSWORD": dsd.Password = value; dsd.PwdProtectPublishedDwf = value.Length > 0; break;
                    case "PROJECT": dsd.ProjectPath = Path.Combine(folder, value); break;
                    case "SHEETSET": dsd.SheetSetName = value; dsd.IsSheetSet = true; break;
                    case "COPIES": dsd.NoOfCopies = uint.Parse(value, CultureInfo.InvariantCulture); break;
                    case "LOG": dsd.LogFilePath = Path.Combine(folder, value); break;
                    case "SHEET":
                        string[] f = value.Split('|');
                        dsd.Entries.Add(new DsdEntryRecord
                        {
                            DwgName = Path.Combine(folder, f[0].Trim()),
                            Layout = f.Length > 1 ? f[1].Trim() : "Model",
                            Title = f.Length > 2 ? f[2].Trim() : "",
                        });
                        break;
                }
            }
            return dsd;
        }
    }
}
