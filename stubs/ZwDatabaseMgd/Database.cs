// Stand-in for the drawing database (the CAD's, not shipped here): an in-memory database whose
// drawing file is a plain text file standing for DWG (ReadDwgFile/SaveAs read and write it).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum DwgVersion { AC1015 = 23, AC1018 = 25, AC1021 = 27, AC1024 = 29, AC1027 = 31, Current = 31 }

    public sealed class BlockTableRecord : DBObject, IEnumerable<ObjectId>
    {
        internal readonly List<ObjectId> m_entities = new List<ObjectId>();

        public const string ModelSpace = "*Model_Space";
        public string Name { get; set; }

        public ObjectId AppendEntity(Entity entity)
        {
            ObjectId id = Database.AddObject(entity, ObjectId);
            m_entities.Add(id);
            Database.TransactionManager.TopTransaction?.Created(entity, this);
            return id;
        }

        public IEnumerator<ObjectId> GetEnumerator() =>
            m_entities.Where(id => !id.IsErased).ToList().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class Database : RXObject
    {
        private readonly List<DBObject> m_objects = new List<DBObject>();
        private readonly TransactionManager m_transactionManager;
        private readonly ObjectId m_modelSpaceId;

        public Database() : this(true, false) { }

        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            m_transactionManager = new TransactionManager(NativeBlock.Alloc(new TransactionStack(this)), true);
            BlockTableRecord ms = new BlockTableRecord { Name = BlockTableRecord.ModelSpace };
            m_modelSpaceId = AddObject(ms, ObjectId.Null);
            Ucsxdir = Vector3d.XAxis;
            Ucsydir = Vector3d.YAxis;
        }

        public TransactionManager TransactionManager => m_transactionManager;
        public ObjectId CurrentSpaceId => m_modelSpaceId;
        public string Filename { get; private set; } = "";
        public string OriginalFileName { get; private set; } = "";
        public DwgVersion OriginalFileVersion { get; private set; } = DwgVersion.Current;
        public Point3d Insbase { get; set; }
        public Point3d Ucsorg { get; set; }
        public Vector3d Ucsxdir { get; set; }
        public Vector3d Ucsydir { get; set; }

        /// <summary>Current space's entities, in order, for the host and the stand-in's queries.</summary>
        public IEnumerable<Entity> CurrentSpaceEntities() =>
            ((BlockTableRecord)m_modelSpaceId.GetObjectInternal()).m_entities
                .Select(id => id.GetObjectInternal() as Entity).Where(e => e != null && !e.IsErased);

        internal ObjectId AddObject(DBObject obj, ObjectId ownerId)
        {
            if (!obj.ObjectId.IsNull)
                throw new Runtime.Exception(ErrorStatus.InvalidInput, "object already in a database");
            obj.m_database = this;
            obj.m_ownerId = ownerId;
            obj.m_id = ObjectId.Register(obj);
            m_objects.Add(obj);
            return obj.ObjectId;
        }

        internal void RemoveObject(DBObject obj)
        {
            m_objects.Remove(obj);
            ObjectId.Unregister(obj.ObjectId);
            ((BlockTableRecord)m_modelSpaceId.GetObjectInternal()).m_entities.Remove(obj.ObjectId);
            obj.m_database = null;
            obj.m_id = ObjectId.Null;
        }

        public void ReadDwgFile(string fileName, FileShare mode, bool allowCPConversion, string password)
        {
            string[] lines;
            try
            {
                lines = File.ReadAllLines(fileName);
            }
            catch (System.Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException)
            {
                throw new Runtime.Exception(ErrorStatus.FileNotFound, e.Message);
            }
            if (lines.Length == 0 || !lines[0].StartsWith(DrawingFile.Magic, StringComparison.Ordinal))
                throw new Runtime.Exception(ErrorStatus.InvalidInput, "not a drawing file: " + fileName);
            DrawingFile.Read(this, lines);
            Filename = Path.GetFullPath(fileName);
            OriginalFileName = fileName;
        }

        public void SaveAs(string fileName, DwgVersion version)
        {
            File.WriteAllLines(fileName, DrawingFile.Write(this));
            Filename = Path.GetFullPath(fileName);
        }

        protected override void DeleteUnmanagedObject()
        {
            base.DeleteUnmanagedObject();
        }
    }

    /// <summary>
    /// The plain text drawing file: a header line, then one line per variable ("VAR NAME value")
    /// and per entity ("ENTITY TYPE layer data...").
    /// </summary>
    public static class DrawingFile
    {
        public const string Magic = "ZALDELIX-DRAWING";
        private static readonly Dictionary<string, Func<string[], Entity>> s_readers =
            new Dictionary<string, Func<string[], Entity>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Entity types register how they read their data words.</summary>
        public static void Register(string type, Func<string[], Entity> reader) { s_readers[type] = reader; }

        internal static void Read(Database db, string[] lines)
        {
            BlockTableRecord ms = (BlockTableRecord)db.CurrentSpaceId.GetObjectInternal();
            for (int i = 1; i < lines.Length; i++)
            {
                string[] w = lines[i].Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                if (w.Length < 2)
                    continue;
                if (w[0] == "VAR" && w.Length > 2)
                    SetVariable(db, w[1], w[2]);
                else if (w[0] == "ENTITY" && w.Length > 2)
                {
                    Func<string[], Entity> reader;
                    if (!s_readers.TryGetValue(w[1], out reader))
                        throw new Runtime.Exception(ErrorStatus.InvalidInput, "unknown entity type " + w[1]);
                    Entity e = reader(w.Skip(3).ToArray());
                    e.Layer = w[2];
                    ObjectId id = db.AddObject(e, ms.ObjectId);
                    ms.m_entities.Add(id);
                }
            }
        }

        internal static IEnumerable<string> Write(Database db)
        {
            yield return Magic + " 1";
            yield return "VAR INSBASE " + FormatPoint(db.Insbase);
            yield return "VAR UCSORG " + FormatPoint(db.Ucsorg);
            yield return "VAR UCSXDIR " + FormatVector(db.Ucsxdir);
            yield return "VAR UCSYDIR " + FormatVector(db.Ucsydir);
            foreach (Entity e in db.CurrentSpaceEntities())
            {
                IFileEntity fe = e as IFileEntity;
                if (fe != null)
                    yield return "ENTITY " + fe.FileType + " " + e.Layer + " " + string.Join(" ", fe.FileData());
            }
        }

        private static void SetVariable(Database db, string name, string value)
        {
            switch (name.ToUpperInvariant())
            {
                case "INSBASE": db.Insbase = ParsePoint(value); break;
                case "UCSORG": db.Ucsorg = ParsePoint(value); break;
                case "UCSXDIR": db.Ucsxdir = ParsePoint(value).GetAsVector(); break;
                case "UCSYDIR": db.Ucsydir = ParsePoint(value).GetAsVector(); break;
            }
        }

        public static Point3d ParsePoint(string text)
        {
            string[] p = text.Split(',');
            double[] v = new double[3];
            for (int i = 0; i < Math.Min(3, p.Length); i++)
                v[i] = double.Parse(p[i], CultureInfo.InvariantCulture);
            return new Point3d(v[0], v[1], v[2]);
        }

        public static string FormatPoint(Point3d p) =>
            string.Format(CultureInfo.InvariantCulture, "{0:R},{1:R},{2:R}", p.X, p.Y, p.Z);

        private static string FormatVector(Vector3d v) => FormatPoint(Point3d.Origin + v);
    }

    /// <summary>An entity that the plain drawing file can hold.</summary>
    public interface IFileEntity
    {
        string FileType { get; }
        IEnumerable<string> FileData();
    }

    /// <summary>The stand-in's native transaction manager of one database: its open transactions.</summary>
    internal sealed class TransactionStack
    {
        internal readonly Database Database;
        internal readonly List<Transaction> Open = new List<Transaction>();
        internal TransactionStack(Database db) { Database = db; }
    }

    public class TransactionManager : RXObject
    {
        public TransactionManager(IntPtr unmanagedObject, bool autoDelete) : base(unmanagedObject, autoDelete) { }

        internal TransactionStack Stack => (TransactionStack)NativeBlock.Target(UnmanagedObject);

        public virtual Transaction StartTransaction()
        {
            return new Transaction(UnmanagedObject, false);
        }

        public Transaction TopTransaction => Stack.Open.Count == 0 ? null : Stack.Open[Stack.Open.Count - 1];
        public int NumberOfActiveTransactions => Stack.Open.Count;

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased = false)
        {
            Transaction tr = TopTransaction;
            if (tr == null)
                throw new Runtime.Exception(ErrorStatus.NotApplicable, "no transaction");
            return tr.GetObject(id, mode, openErased);
        }

        /// <summary>The stand-in draws nothing, so there is nothing to flush.</summary>
        public void QueueForGraphicsFlush() { }

        protected override void DeleteUnmanagedObject()
        {
            if (AutoDelete)
                base.DeleteUnmanagedObject();
        }
    }

    public class Transaction : RXObject
    {
        private readonly Dictionary<DBObject, DBObject> m_snapshots = new Dictionary<DBObject, DBObject>();
        private readonly List<DBObject> m_created = new List<DBObject>();
        private bool m_ended;

        /// <summary>
        /// The unmanaged object is the native transaction manager the transaction belongs to; a new
        /// transaction becomes its top transaction.
        /// </summary>
        protected internal Transaction(IntPtr unmanagedPointer, bool autoDelete) : base(unmanagedPointer, autoDelete)
        {
            Stack.Open.Add(this);
        }

        internal TransactionStack Stack => (TransactionStack)NativeBlock.Target(UnmanagedObject);

        public virtual TransactionManager TransactionManager => Stack.Database.TransactionManager;

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false);

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased)
        {
            DBObject obj = id.GetObjectInternal();
            if (obj == null)
                throw new Runtime.Exception(ErrorStatus.NullObjectId);
            if (obj.IsErased && !openErased)
                throw new Runtime.Exception(ErrorStatus.WasErased);
            if (mode == OpenMode.ForWrite)
                Remember(obj);
            return obj;
        }

        internal void Remember(DBObject obj)
        {
            if (!m_snapshots.ContainsKey(obj) && !m_created.Contains(obj))
                m_snapshots.Add(obj, (DBObject)obj.Clone());
        }

        internal void Created(DBObject obj, DBObject owner) { m_created.Add(obj); }

        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (!add && obj.Database != null)
                obj.Database.RemoveObject(obj);
        }

        public virtual void Commit()
        {
            if (m_ended)
                throw new Runtime.Exception(ErrorStatus.NotApplicable, "transaction has ended");
            Transaction outer = Outer();
            if (outer != null)
            {
                // A nested transaction hands its undo record to the one around it.
                foreach (var kv in m_snapshots)
                    if (!outer.m_snapshots.ContainsKey(kv.Key) && !outer.m_created.Contains(kv.Key))
                        outer.m_snapshots.Add(kv.Key, kv.Value);
                outer.m_created.AddRange(m_created);
            }
            End();
        }

        public void Abort()
        {
            if (m_ended)
                return;
            foreach (var kv in m_snapshots)
                kv.Key.Restore(kv.Value);
            foreach (DBObject obj in m_created)
                obj.Database?.RemoveObject(obj);
            End();
        }

        private Transaction Outer()
        {
            int i = Stack.Open.IndexOf(this);
            return i > 0 ? Stack.Open[i - 1] : null;
        }

        private void End()
        {
            m_ended = true;
            m_snapshots.Clear();
            m_created.Clear();
            Stack.Open.Remove(this);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && !m_ended)
                Abort();
            base.Dispose(disposing);
        }

        protected override void DeleteUnmanagedObject() { }
    }

    public class HostApplicationServices
    {
        public static HostApplicationServices Current { get; set; } = new HostApplicationServices();

        /// <summary>The database the host works on; the host sets it when a drawing becomes current.</summary>
        public static Database WorkingDatabase { get; set; }

        public virtual string UserRegistryProductRootKey => "Software\\EvnoTec\\ZaldeLix\\R1.0";
    }
}
