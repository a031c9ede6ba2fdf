// Stand-in for the drawing-database API's marshaling of native result buffers (the CAD's, not
// shipped here): the host SDK's resbuf chain and its conversion to and from typed values.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

/// <summary>One link of a native result-buffer chain.</summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct resbuf
{
    /// <summary>
    /// Converts between TypedValue arrays and a chain of resbuf links in unmanaged memory, and
    /// reads a full sub-entity path from a raw block. KindOf maps each type code to the resval
    /// union member that holds its value, and both conversions and FreeResbuf go by it.
    /// TypedValuesToResbuf allocates each link, and each string copy, with AllocHGlobal. FreeResbuf
    /// releases exactly those allocations: a string link's copy first, then the link itself. A
    /// chain from TypedValuesToResbuf is therefore freed with FreeResbuf.
    /// </summary>
    public resbuf* rbnext;
    public short restype;
    public resbuf_value resval;
}

[StructLayout(LayoutKind.Explicit)]
public unsafe struct resbuf_value
{
    [FieldOffset(0)] public double rreal;
    [FieldOffset(0)] public fixed double rpoint[3];
    [FieldOffset(0)] public short rint;
    [FieldOffset(0)] public int rlong;
    [FieldOffset(0)] public char* rstring;
    [FieldOffset(0)] public long mnInt64;
}

namespace EvnoTec.ZaldeLix.Runtime
{
    public static unsafe class Marshaler
    {
        private enum Kind { None, Real, Point, Short, Long, String, Id }

        /// <summary>The kind of value a type code carries: LISP codes (5000...) and DXF group codes.</summary>
        private static Kind KindOf(int code)
        {
            switch (code)
            {
                case 5001: case 5004: return Kind.Real;
                case 5002: case 5009: return Kind.Point;
                case 5003: return Kind.Short;
                case 5010: case 5007: return Kind.Long;
                case 5005: return Kind.String;
                case 5006: case -1: case -2: return Kind.Id;
                case -4: return Kind.String;
            }
            if (code >= 5000)
                return Kind.None;
            if ((code >= 0 && code <= 9) || (code >= 100 && code <= 109) || (code >= 300 && code <= 309) || (code >= 1000 && code <= 1009))
                return Kind.String;
            if ((code >= 10 && code <= 39) || (code >= 110 && code <= 139) || (code >= 1010 && code <= 1039))
                return Kind.Point;
            if ((code >= 40 && code <= 59) || (code >= 140 && code <= 149) || (code >= 1040 && code <= 1042))
                return Kind.Real;
            if ((code >= 60 && code <= 79) || (code >= 170 && code <= 179) || (code >= 270 && code <= 289) || code == 1070)
                return Kind.Short;
            if ((code >= 90 && code <= 99) || code == 1071)
                return Kind.Long;
            if (code >= 330 && code <= 369)
                return Kind.Id;
            return Kind.None;
        }

        public static IntPtr TypedValuesToResbuf(TypedValue[] values)
        {
            resbuf* head = null, tail = null;
            foreach (TypedValue tv in values)
            {
                resbuf* rb = (resbuf*)Marshal.AllocHGlobal(sizeof(resbuf));
                *rb = default(resbuf);
                rb->restype = tv.TypeCode;
                switch (KindOf(tv.TypeCode))
                {
                    case Kind.Real: rb->resval.rreal = Convert.ToDouble(tv.Value); break;
                    case Kind.Short: rb->resval.rint = Convert.ToInt16(tv.Value); break;
                    case Kind.Long: rb->resval.rlong = Convert.ToInt32(tv.Value); break;
                    case Kind.String: rb->resval.rstring = (char*)Marshal.StringToHGlobalUni(Convert.ToString(tv.Value)); break;
                    case Kind.Id: rb->resval.mnInt64 = ((ObjectId)tv.Value).OldIdPtr.ToInt64(); break;
                    case Kind.Point:
                        Point3d p = tv.Value is Point2d p2 ? new Point3d(p2.X, p2.Y, 0) : (Point3d)tv.Value;
                        rb->resval.rpoint[0] = p.X; rb->resval.rpoint[1] = p.Y; rb->resval.rpoint[2] = p.Z;
                        break;
                }
                if (head == null) head = rb; else tail->rbnext = rb;
                tail = rb;
            }
            return (IntPtr)head;
        }

        public static TypedValue[] ResbufToTypedValues(IntPtr buffer)
        {
            List<TypedValue> values = new List<TypedValue>();
            for (resbuf* rb = (resbuf*)buffer; rb != null; rb = rb->rbnext)
            {
                object v = null;
                switch (KindOf(rb->restype))
                {
                    case Kind.Real: v = rb->resval.rreal; break;
                    case Kind.Short: v = rb->resval.rint; break;
                    case Kind.Long: v = rb->resval.rlong; break;
                    case Kind.String: v = rb->resval.rstring == null ? null : new string(rb->resval.rstring); break;
                    case Kind.Id: v = new ObjectId(new IntPtr(rb->resval.mnInt64)); break;
                    case Kind.Point:
                        if (rb->restype == 5002)
                            v = new Point2d(rb->resval.rpoint[0], rb->resval.rpoint[1]);
                        else
                            v = new Point3d(rb->resval.rpoint[0], rb->resval.rpoint[1], rb->resval.rpoint[2]);
                        break;
                }
                values.Add(new TypedValue(rb->restype, v));
            }
            return values.ToArray();
        }

        /// <summary>
        /// Reads a native full sub-entity path: its object id array (data pointer, length at 8),
        /// then at 16 the sub-entity id (type, index).
        /// </summary>
        public static FullSubentityPath CopyToManagedFullSubentityPath(IntPtr path)
        {
            if (path == IntPtr.Zero)
                return FullSubentityPath.Null;
            byte* p = (byte*)path;
            int* data = *(int**)p;
            ObjectId[] ids = new ObjectId[*(int*)(p + 8)];
            for (int i = 0; i < ids.Length; i++)
                ids[i] = new ObjectId(new IntPtr(data[i]));
            return new FullSubentityPath(ids, new SubentityId((SubentityType)(*(int*)(p + 16)), *(int*)(p + 20)));
        }

        public static void FreeResbuf(IntPtr buffer)
        {
            resbuf* rb = (resbuf*)buffer;
            while (rb != null)
            {
                resbuf* next = rb->rbnext;
                if (KindOf(rb->restype) == Kind.String && rb->resval.rstring != null)
                    Marshal.FreeHGlobal((IntPtr)rb->resval.rstring);
                Marshal.FreeHGlobal((IntPtr)rb);
                rb = next;
            }
        }
    }
}
