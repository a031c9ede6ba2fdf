// Stand-in for the drawing-database API (the CAD's, not shipped here): object ids, objects and
// entities, transactions and the typed values of result buffers, over an in-memory database.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    /// <summary>Identifies a database object; the stand-in's native id is a 32-bit number.</summary>
    public struct ObjectId : IComparable<ObjectId>
    {
        private static readonly Dictionary<int, DBObject> s_objects = new Dictionary<int, DBObject>();
        private static int s_next;
        private readonly IntPtr m_id;

        public ObjectId(IntPtr oldIdPtr) { m_id = oldIdPtr; }

        public static ObjectId Null => new ObjectId(IntPtr.Zero);
        public IntPtr OldIdPtr => m_id;
        public bool IsNull => m_id == IntPtr.Zero;
        public bool IsValid => GetObjectInternal() != null;
        public bool IsErased => GetObjectInternal()?.IsErased ?? true;
        public Database Database => GetObjectInternal()?.Database;
        /// <summary>
        /// The handle is the id's own number from a process-wide counter, unlike the real API,
        /// where a handle is a per-database value apart from the id and has its own Handle type.
        /// </summary>
        public long Handle => m_id.ToInt64();
        public RXClass ObjectClass => GetObjectInternal()?.GetRXClass();

        internal static ObjectId Register(DBObject obj)
        {
            lock (s_objects)
            {
                int id = ++s_next;
                s_objects.Add(id, obj);
                return new ObjectId(new IntPtr(id));
            }
        }

        internal static void Unregister(ObjectId id)
        {
            lock (s_objects)
                s_objects.Remove(id.m_id.ToInt32());
        }

        internal DBObject GetObjectInternal()
        {
            lock (s_objects)
            {
                DBObject obj;
                return s_objects.TryGetValue(m_id.ToInt32(), out obj) ? obj : null;
            }
        }

        /// <summary>
        /// With no top transaction the object comes back directly, unlike the real method, which
        /// throws when no transaction is active.
        /// </summary>
        public DBObject GetObject(OpenMode mode)
        {
            DBObject obj = GetObjectInternal();
            if (obj == null)
                throw new Runtime.Exception(ErrorStatus.NullObjectId);
            Transaction tr = obj.Database?.TransactionManager.TopTransaction;
            return tr != null ? tr.GetObject(this, mode) : obj;
        }

        public static bool operator ==(ObjectId a, ObjectId b) => a.m_id == b.m_id;
        public static bool operator !=(ObjectId a, ObjectId b) => a.m_id != b.m_id;
        public override bool Equals(object obj) => obj is ObjectId id && id == this;
        public override int GetHashCode() => m_id.GetHashCode();
        public int CompareTo(ObjectId other) => m_id.ToInt64().CompareTo(other.m_id.ToInt64());
        public override string ToString() => "(" + m_id.ToInt64().ToString(CultureInfo.InvariantCulture) + ")";
    }

    public abstract class DBObject : RXObject
    {
        internal Database m_database;
        internal ObjectId m_id;
        internal ObjectId m_ownerId;
        private bool m_erased;

        public ObjectId ObjectId => m_id;
        public ObjectId OwnerId => m_ownerId;
        public Database Database => m_database;
        public bool IsErased => m_erased;
        public bool IsNewObject => m_id.IsNull;

        public void Erase() { Erase(true); }

        /// <summary>
        /// Whether the object is open for write is not checked, unlike the real API, which throws
        /// when it is not.
        /// </summary>
        public void Erase(bool erasing)
        {
            m_database?.TransactionManager.TopTransaction?.Remember(this);
            m_erased = erasing;
        }

        /// <summary>A deep copy, not in any database.</summary>
        public virtual object Clone()
        {
            DBObject copy = (DBObject)MemberwiseClone();
            copy.m_database = null;
            copy.m_id = ObjectId.Null;
            copy.m_ownerId = ObjectId.Null;
            copy.m_erased = false;
            copy.ReplaceNative();
            copy.CopyFrom(this);
            return copy;
        }

        /// <summary>Deep-copies the parts a MemberwiseClone would share.</summary>
        protected virtual void CopyFrom(DBObject source) { }

        /// <summary>Writes the object's state back from a copy taken earlier (transaction abort).</summary>
        internal virtual void Restore(DBObject snapshot)
        {
            m_erased = snapshot.m_erased;
            CopyStateFrom(snapshot);
        }

        protected virtual void CopyStateFrom(DBObject snapshot) { }

        private void ReplaceNative() { SetUnmanagedObject(NativeBlock.Alloc(this)); }

        public override RXClass GetRXClass() => RXClass.For(GetType());
    }

    public abstract class Entity : DBObject
    {
        public string Layer { get; set; } = "0";

        /// <summary>The entity's extents, or null when it has none.</summary>
        public virtual Extents3d? Bounds => null;

        public virtual void TransformBy(Matrix3d transform) { }

        public virtual void Explode(DBObjectCollection entitySet) { throw new Runtime.Exception(ErrorStatus.NotApplicable); }

        protected override void CopyStateFrom(DBObject snapshot) { Layer = ((Entity)snapshot).Layer; }
    }

    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }

        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }

        public void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }

        public void AddExtents(Extents3d e) { AddPoint(e.MinPoint); AddPoint(e.MaxPoint); }
        public override string ToString() => "(" + MinPoint + "," + MaxPoint + ")";
    }

    public class DBObjectCollection : Collection<DBObject>, IDisposable
    {
        public void Dispose() { }
    }

    public class ObjectIdCollection : Collection<ObjectId>
    {
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) { foreach (ObjectId id in ids) Add(id); }
    }

    public enum SubentityType { Null = 0, Face = 1, Edge = 2, Vertex = 3, Class = 6 }

    public struct SubentityId
    {
        public SubentityId(SubentityType type, IntPtr index) { Type = type; IndexPtr = index; ClassPtr = IntPtr.Zero; }
        public SubentityId(SubentityType type, int index) : this(type, new IntPtr(index)) { }
        public SubentityId(RXClass rxClass, IntPtr index) { Type = SubentityType.Class; IndexPtr = index; ClassPtr = rxClass?.UnmanagedObject ?? IntPtr.Zero; }

        public SubentityType Type { get; }
        public IntPtr IndexPtr { get; }
        public int Index => IndexPtr.ToInt32();
        public IntPtr ClassPtr { get; }
        public static SubentityId Null => new SubentityId(SubentityType.Null, 0);
    }

    public struct FullSubentityPath
    {
        public FullSubentityPath(ObjectId[] objectIds, SubentityId subentId)
        {
            m_ids = objectIds;
            SubentId = subentId;
        }

        private readonly ObjectId[] m_ids;
        public SubentityId SubentId { get; }
        public ObjectId[] GetObjectIds() => m_ids ?? new ObjectId[0];
        public static FullSubentityPath Null => new FullSubentityPath(new ObjectId[0], SubentityId.Null);
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public TypedValue(int typeCode) : this(typeCode, null) { }

        public short TypeCode { get; }
        public object Value { get; }

        public override bool Equals(object obj) => obj is TypedValue t && t.TypeCode == TypeCode && Equals(t.Value, Value);
        public override int GetHashCode() => TypeCode ^ (Value?.GetHashCode() ?? 0);
        public override string ToString() => "(" + TypeCode + "," + Convert.ToString(Value, CultureInfo.InvariantCulture) + ")";
    }

    public sealed class ResultBuffer : DisposableWrapper, IEnumerable
    {
        private readonly List<TypedValue> m_values = new List<TypedValue>();

        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { m_values.AddRange(values); }

        /// <summary>Reads a native resbuf chain into a managed buffer.</summary>
        public static ResultBuffer Create(IntPtr buffer, bool autoDelete)
        {
            ResultBuffer rb = new ResultBuffer(Marshaler.ResbufToTypedValues(buffer));
            if (autoDelete)
                Marshaler.FreeResbuf(buffer);
            return rb;
        }

        public void Add(TypedValue value) { m_values.Add(value); }
        public TypedValue[] AsArray() => m_values.ToArray();
        public IEnumerator GetEnumerator() => m_values.GetEnumerator();
        public override string ToString() => "(" + string.Join(",", m_values) + ")";
        protected override void DeleteUnmanagedObject() { }
    }

    public enum ReservedStringEnumType { ByLayer = 0, ByBlock = 1, Standard = 2, Model = 3, Paper = 4, Continuous = 5, Default = 6, Global = 7, Normal = 8 }

    public static unsafe class Utilities
    {
        private static readonly Dictionary<ReservedStringEnumType, IntPtr> s_strings = new Dictionary<ReservedStringEnumType, IntPtr>();

        /// <summary>The reserved name as a native string that the database keeps for its lifetime.</summary>
        public static char* zcdbGetReservedString(ReservedStringEnumType type, bool getLocalized)
        {
            lock (s_strings)
            {
                IntPtr s;
                if (!s_strings.TryGetValue(type, out s))
                    s_strings.Add(type, s = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(type.ToString()));
                return (char*)s;
            }
        }
    }

    public enum LineWeight
    {
        ByLineWeightDefault = -3, ByBlock = -2, ByLayer = -1,
        LineWeight000 = 0, LineWeight005 = 5, LineWeight009 = 9, LineWeight013 = 13, LineWeight015 = 15,
        LineWeight018 = 18, LineWeight020 = 20, LineWeight025 = 25, LineWeight030 = 30, LineWeight035 = 35,
        LineWeight040 = 40, LineWeight050 = 50, LineWeight053 = 53, LineWeight060 = 60, LineWeight070 = 70,
        LineWeight080 = 80, LineWeight090 = 90, LineWeight100 = 100, LineWeight106 = 106, LineWeight120 = 120,
        LineWeight140 = 140, LineWeight158 = 158, LineWeight200 = 200, LineWeight211 = 211
    }
}
