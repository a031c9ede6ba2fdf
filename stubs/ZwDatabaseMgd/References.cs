// Stand-in for the drawing database's tables, dictionaries and references (the CAD's, not shipped
// here): block table with xref blocks, text styles, layouts, raster image definitions, the xref
// graph and the program's file search, kept in the plain text drawing file as lines of their own:
//   XREF name|path            STYLE name|file|bigFont|typeFace|isShape(0/1)
//   LAYOUT name|device|styleSheet          IMAGE name|sourceFile|activeFile
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using EvnoTec.ZaldeLix.GraphicsInterface;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum FindFileHint { Default = 0, FontFile = 1, CompiledShapeFile = 2, TrueTypeFontFile = 3, EmbeddedImageFile = 4, XRefDrawing = 5 }

    public partial class HostApplicationServices
    {
        /// <summary>
        /// The full path of a file: the path as given, then the file relative to the drawing's
        /// folder, its name alone there, then relative to the current folder. Throws when none exists.
        /// </summary>
        public virtual string FindFile(string fileName, Database database, FindFileHint hint)
        {
            if (string.IsNullOrEmpty(fileName))
                throw new Runtime.Exception(ErrorStatus.FileNotFound, "no file name");
            List<string> tries = new List<string>();
            string name = fileName.Replace('\\', Path.DirectorySeparatorChar);
            if (Path.IsPathRooted(name))
                tries.Add(name);
            string folder = database != null && database.Filename.Length > 0 ? Path.GetDirectoryName(database.Filename) : null;
            if (folder != null)
            {
                if (!Path.IsPathRooted(name))
                    tries.Add(Path.Combine(folder, name));
                tries.Add(Path.Combine(folder, Path.GetFileName(name)));
            }
            if (!Path.IsPathRooted(name))
                tries.Add(Path.GetFullPath(name));
            foreach (string path in tries)
                if (File.Exists(path))
                    return Path.GetFullPath(path);
            throw new Runtime.Exception(ErrorStatus.FileNotFound, fileName);
        }
    }

    public sealed partial class BlockTableRecord
    {
        /// <summary>The drawing file an xref block stands for, "" for a block of this drawing.</summary>
        public string PathName { get; set; } = "";
        public bool IsFromExternalReference => PathName.Length > 0;

        protected override void CopyStateFrom(DBObject snapshot)
        {
            BlockTableRecord s = (BlockTableRecord)snapshot;
            Name = s.Name;
            PathName = s.PathName;
        }
    }

    public sealed partial class Database
    {
        private ObjectId m_blockTableId, m_textStyleTableId, m_namedObjectsDictionaryId, m_layoutDictionaryId;

        public ObjectId BlockTableId { get { EnsureTables(); return m_blockTableId; } }
        public ObjectId TextStyleTableId { get { EnsureTables(); return m_textStyleTableId; } }
        public ObjectId NamedObjectsDictionaryId { get { EnsureTables(); return m_namedObjectsDictionaryId; } }
        public ObjectId LayoutDictionaryId { get { EnsureTables(); return m_layoutDictionaryId; } }

        /// <summary>A database's own tables: its blocks with the model space, the Standard text style and the Model layout.</summary>
        private void EnsureTables()
        {
            if (!m_blockTableId.IsNull)
                return;
            BlockTable blocks = new BlockTable();
            m_blockTableId = AddObject(blocks, ObjectId.Null);
            blocks.Records.Add(m_modelSpaceId);
            m_modelSpaceId.GetObjectInternal().m_ownerId = m_blockTableId;
            TextStyleTable styles = new TextStyleTable();
            m_textStyleTableId = AddObject(styles, ObjectId.Null);
            styles.Records.Add(AddObject(new TextStyleTableRecord { Name = "Standard", FileName = "txt.shx" }, m_textStyleTableId));
            DBDictionary nod = new DBDictionary();
            m_namedObjectsDictionaryId = AddObject(nod, ObjectId.Null);
            DBDictionary layouts = new DBDictionary();
            m_layoutDictionaryId = AddObject(layouts, m_namedObjectsDictionaryId);
            nod.Entries.Add("ACAD_LAYOUT", m_layoutDictionaryId);
            layouts.Entries.Add("Model", AddObject(new Layout { LayoutName = "Model" }, m_layoutDictionaryId));
        }

        internal T Table<T>(ObjectId id) where T : DBObject => (T)id.GetObjectInternal();

        /// <summary>
        /// The host (node 0) and its xref blocks. Unresolved xrefs have no database; nested xrefs
        /// become known only once an xref drawing is read, so every xref here is direct.
        /// </summary>
        public XrefGraph GetHostDwgXrefGraph(bool includeGhosts)
        {
            XrefGraph graph = new XrefGraph();
            graph.Nodes.Add(new XrefGraphNode(this, ObjectId.Null, false));
            foreach (ObjectId id in Table<BlockTable>(BlockTableId).Records)
            {
                BlockTableRecord btr = (BlockTableRecord)id.GetObjectInternal();
                if (btr.IsFromExternalReference && (includeGhosts || !btr.IsErased))
                    graph.Nodes.Add(new XrefGraphNode(null, id, false));
            }
            return graph;
        }
    }

    /// <summary>Reads and writes the tables' lines of the plain drawing file.</summary>
    internal static class DrawingFileTables
    {
        internal static void Read(Database db, string kind, string line)
        {
            string[] f = line.Trim().Substring(kind.Length).Trim().Split('|');
            string F(int i) => i < f.Length ? f[i] : "";
            switch (kind.ToUpperInvariant())
            {
                case "XREF":
                    BlockTable blocks = db.Table<BlockTable>(db.BlockTableId);
                    blocks.Records.Add(db.AddObject(new BlockTableRecord { Name = F(0), PathName = F(1) }, db.BlockTableId));
                    break;
                case "STYLE":
                    TextStyleTable styles = db.Table<TextStyleTable>(db.TextStyleTableId);
                    TextStyleTableRecord style = styles.Records.Select(id => (TextStyleTableRecord)id.GetObjectInternal())
                        .FirstOrDefault(s => string.Equals(s.Name, F(0), StringComparison.OrdinalIgnoreCase));
                    if (style == null)
                        styles.Records.Add(db.AddObject(style = new TextStyleTableRecord { Name = F(0) }, db.TextStyleTableId));
                    style.FileName = F(1);
                    style.BigFontFileName = F(2);
                    style.TypeFace = F(3);
                    style.IsShapeFile = F(4) == "1";
                    break;
                case "LAYOUT":
                    DBDictionary layouts = db.Table<DBDictionary>(db.LayoutDictionaryId);
                    Layout layout = layouts.Entries.ContainsKey(F(0)) ? (Layout)layouts.Entries[F(0)].GetObjectInternal() : null;
                    if (layout == null)
                        layouts.Entries.Add(F(0), db.AddObject(layout = new Layout { LayoutName = F(0) }, db.LayoutDictionaryId));
                    layout.PlotConfigurationName = F(1);
                    layout.CurrentStyleSheet = F(2);
                    break;
                case "IMAGE":
                    DBDictionary nod = db.Table<DBDictionary>(db.NamedObjectsDictionaryId);
                    if (!nod.Contains("ACAD_IMAGE_DICT"))
                        nod.Entries.Add("ACAD_IMAGE_DICT", db.AddObject(new DBDictionary(), db.NamedObjectsDictionaryId));
                    ObjectId imagesId = nod.GetAt("ACAD_IMAGE_DICT");
                    DBDictionary images = db.Table<DBDictionary>(imagesId);
                    images.Entries[F(0)] = db.AddObject(new RasterImageDef { SourceFileName = F(1), ActiveFileName = F(2) }, imagesId);
                    break;
            }
        }

        internal static IEnumerable<string> Write(Database db)
        {
            foreach (ObjectId id in db.Table<BlockTable>(db.BlockTableId).Records)
            {
                BlockTableRecord b = (BlockTableRecord)id.GetObjectInternal();
                if (b.IsFromExternalReference && !b.IsErased)
                    yield return "XREF " + b.Name + "|" + b.PathName;
            }
            foreach (ObjectId id in db.Table<TextStyleTable>(db.TextStyleTableId).Records)
            {
                TextStyleTableRecord s = (TextStyleTableRecord)id.GetObjectInternal();
                yield return "STYLE " + string.Join("|", s.Name, s.FileName, s.BigFontFileName, s.TypeFace, s.IsShapeFile ? "1" : "0");
            }
            foreach (var e in db.Table<DBDictionary>(db.LayoutDictionaryId).Entries)
            {
                Layout l = (Layout)e.Value.GetObjectInternal();
                yield return "LAYOUT " + string.Join("|", l.LayoutName, l.PlotConfigurationName, l.CurrentStyleSheet);
            }
            DBDictionary nod = db.Table<DBDictionary>(db.NamedObjectsDictionaryId);
            if (nod.Contains("ACAD_IMAGE_DICT"))
                foreach (var e in db.Table<DBDictionary>(nod.GetAt("ACAD_IMAGE_DICT")).Entries)
                {
                    RasterImageDef d = e.Value.GetObjectInternal() as RasterImageDef;
                    if (d != null && !d.IsErased)
                        yield return "IMAGE " + string.Join("|", e.Key, d.SourceFileName, d.ActiveFileName);
                }
        }
    }

    /// <summary>A table of records, enumerated as their ids.</summary>
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal List<ObjectId> Records = new List<ObjectId>();

        public IEnumerator<ObjectId> GetEnumerator() => Records.Where(id => !id.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        protected override void CopyFrom(DBObject source) { Records = new List<ObjectId>(((SymbolTable)source).Records); }
        protected override void CopyStateFrom(DBObject snapshot) { Records = new List<ObjectId>(((SymbolTable)snapshot).Records); }
    }

    public sealed class BlockTable : SymbolTable { }

    public sealed class TextStyleTable : SymbolTable { }

    public sealed class TextStyleTableRecord : DBObject
    {
        public string Name { get; set; } = "";
        /// <summary>The font or shape file; "" for a TrueType font, which goes by its typeface.</summary>
        public string FileName { get; set; } = "";
        public string BigFontFileName { get; set; } = "";
        public bool IsShapeFile { get; set; }
        internal string TypeFace { get; set; } = "";
        public FontDescriptor Font => new FontDescriptor(TypeFace);

        protected override void CopyStateFrom(DBObject snapshot)
        {
            TextStyleTableRecord s = (TextStyleTableRecord)snapshot;
            Name = s.Name; FileName = s.FileName; BigFontFileName = s.BigFontFileName; IsShapeFile = s.IsShapeFile; TypeFace = s.TypeFace;
        }
    }

    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public string Key { get; }
        public ObjectId Value { get; }

        public static implicit operator DictionaryEntry(DBDictionaryEntry e) => new DictionaryEntry(e.Key, e.Value);
    }

    /// <summary>Named entries, each the id of an object the dictionary owns; names ignore case.</summary>
    public sealed class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        internal Dictionary<string, ObjectId> Entries = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);

        public bool Contains(string entryName) => Entries.ContainsKey(entryName);

        public ObjectId GetAt(string entryName)
        {
            ObjectId id;
            if (!Entries.TryGetValue(entryName, out id))
                throw new Runtime.Exception(ErrorStatus.KeyNotFound, entryName);
            return id;
        }

        public IEnumerator<DBDictionaryEntry> GetEnumerator() =>
            Entries.Where(e => !e.Value.IsErased).Select(e => new DBDictionaryEntry(e.Key, e.Value)).ToList().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        protected override void CopyFrom(DBObject source) { Entries = new Dictionary<string, ObjectId>(((DBDictionary)source).Entries, StringComparer.OrdinalIgnoreCase); }
        protected override void CopyStateFrom(DBObject snapshot) { CopyFrom(snapshot); }
    }

    public class PlotSettings : DBObject
    {
        /// <summary>The plot device or its configuration file; "None" when there is none.</summary>
        public string PlotConfigurationName { get; internal set; } = "None";
        /// <summary>The plot style table; "" when there is none.</summary>
        public string CurrentStyleSheet { get; internal set; } = "";

        protected override void CopyStateFrom(DBObject snapshot)
        {
            PlotSettings s = (PlotSettings)snapshot;
            PlotConfigurationName = s.PlotConfigurationName; CurrentStyleSheet = s.CurrentStyleSheet;
        }
    }

    public sealed class Layout : PlotSettings
    {
        public string LayoutName { get; internal set; } = "";
    }

    /// <summary>An image file the drawing refers to: its saved path and the path it was last found at.</summary>
    public sealed class RasterImageDef : DBObject
    {
        public string SourceFileName { get; set; } = "";
        /// <summary>The file the image was loaded from, "" while it has never been found.</summary>
        public string ActiveFileName { get; set; } = "";
        /// <summary>Loads the image from the active file, else from the saved path as the program finds it.</summary>
        public void Load()
        {
            string file = ActiveFileName;
            if (file.Length == 0 || !File.Exists(file))
            {
                try { file = HostApplicationServices.Current.FindFile(SourceFileName, Database, FindFileHint.EmbeddedImageFile); }
                catch (Runtime.Exception) { return; }
            }
            ActiveFileName = file;
        }

        protected override void CopyStateFrom(DBObject snapshot)
        {
            RasterImageDef s = (RasterImageDef)snapshot;
            SourceFileName = s.SourceFileName; ActiveFileName = s.ActiveFileName;
        }
    }

    public sealed class XrefGraphNode
    {
        internal XrefGraphNode(Database database, ObjectId blockId, bool nested)
        {
            Database = database; BlockTableRecordId = blockId; IsNested = nested;
        }

        /// <summary>The drawing's database: the host's for node 0, null for an xref not loaded.</summary>
        public Database Database { get; }
        public ObjectId BlockTableRecordId { get; }
        public bool IsNested { get; }
    }

    public sealed class XrefGraph
    {
        internal readonly List<XrefGraphNode> Nodes = new List<XrefGraphNode>();
        public int NumNodes => Nodes.Count;
        public XrefGraphNode GetXrefNode(int index) => Nodes[index];
    }
}

namespace EvnoTec.ZaldeLix.GraphicsInterface
{
    /// <summary>A TrueType font by its typeface.</summary>
    public struct FontDescriptor
    {
        internal FontDescriptor(string typeFace) { TypeFace = typeFace; }

        public string TypeFace { get; }
    }
}
