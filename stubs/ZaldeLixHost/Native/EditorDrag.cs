// Stand-in for the CAD program's drags and jigs (not rebuilt here): a typed answer is the final
// pick of a drag. A selection drag hands each point to the caller's sampler; a jig's drag calls the
// jig's sampler, which acquires the typed point, distance, angle or text, then updates and draws
// the jig; the input reactors hear when dragging starts and ends.
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.GraphicsInterface;
using EvnoTec.ZaldeLix.Runtime;
using static ZaldeLix.Host.EditorHost;

namespace ZaldeLix.Host
{
    /// <summary>A jig's entry points: sample the input, update, its entity, or the drawable of a drawing jig.</summary>
    public unsafe struct ZcEdJigVtbl
    {
        private void* m_sampler;
        public delegate*<void*, ZcEdJig.DragStatus> sampler { get => (delegate*<void*, ZcEdJig.DragStatus>)m_sampler; set => m_sampler = value; }
        private void* m_update;
        public delegate*<void*, int> update { get => (delegate*<void*, int>)m_update; set => m_update = value; }
        private void* m_entity;
        public delegate*<void*, ZcDbEntity*> entity { get => (delegate*<void*, ZcDbEntity*>)m_entity; set => m_entity = value; }
        private void* m_drawable;
        public delegate*<void*, ZcDbEntity*> drawable { get => (delegate*<void*, ZcDbEntity*>)m_drawable; set => m_drawable = value; }
    }

    /// <summary>A drawable's entry points.</summary>
    public unsafe struct ZcGiDrawableVtbl
    {
        private void* m_worldDraw;
        public delegate*<void*, ZcGiWorldDraw*, int> worldDraw { get => (delegate*<void*, ZcGiWorldDraw*, int>)m_worldDraw; set => m_worldDraw = value; }
        private void* m_viewportDraw;
        public delegate*<void*, ZcGiViewportDraw*, void> viewportDraw { get => (delegate*<void*, ZcGiViewportDraw*, void>)m_viewportDraw; set => m_viewportDraw = value; }
    }

    /// <summary>The draw context a drawable is drawn into; the stand-in shows nothing.</summary>
    internal sealed class HostWorldDraw : WorldDraw
    {
        public HostWorldDraw() : base(IntPtr.Zero, true) { SetUnmanagedObject(NativeBlock.Alloc(this)); }
    }

    public static unsafe partial class Native
    {
        private static bool s_dragAnnounced;
        private static Point3d s_dragPoint;

        private static void BeginDrag(char* prompt)
        {
            if (s_dragAnnounced)
                return;
            s_dragAnnounced = true;
            foreach (IntPtr r in Listeners(Events.Dragging))
                if (V(r)->beginDragSequence != null) V(r)->beginDragSequence(r.ToPointer(), prompt);
        }

        private static void EndDrag(int status, Vector3d offset)
        {
            s_dragAnnounced = false;
            ZcGePoint3d pick = ToNative(s_dragPoint);
            ZcGeVector3d vec = new ZcGeVector3d { x = offset.X, y = offset.Y, z = offset.Z };
            foreach (IntPtr r in Listeners(Events.DraggingEnded))
                if (V(r)->endDragSequence != null) V(r)->endDragSequence(r.ToPointer(), (Zcad.PromptStatus)status, &pick, &vec);
        }

        /// <summary>
        /// Drags a selection: the sampler gets the typed point and gives the transform of the
        /// dragged objects; SamplerStatus Cancel (2) cancels. The point is the result.
        /// </summary>
        public static int zcedDragGen(long* ss, char* prompt, int cursor, IntPtr sampler, double* result)
        {
            TakeInitGet(out int flags, out Keywords keywords);
            var callback = (delegate* unmanaged[Cdecl]<Point3d*, Matrix3d*, int>)sampler;
            Matrix3d* xform = (Matrix3d*)Allocate((ulong)sizeof(Matrix3d));
            Point3d* at = (Point3d*)Allocate((ulong)sizeof(Point3d));
            *xform = Matrix3d.Identity;
            BeginDrag(prompt);
            int status = Ask(new string(prompt), flags, keywords, text =>
            {
                Point3d p;
                if (!TryPoint(text, out p))
                    return "Invalid point.";
                if (!InputPoint(ref p))
                    return "";
                *at = p;
                if (callback(at, xform) == 2)
                    throw new OperationCanceledException();
                return null;
            });
            s_dragPoint = *at;
            Vector3d offset = new Vector3d((*xform)[0, 3], (*xform)[1, 3], (*xform)[2, 3]);
            if (status == RTNORM)
            {
                result[0] = at->X;
                result[1] = at->Y;
                result[2] = at->Z;
            }
            Free(xform);
            Free(at);
            EndDrag(status, offset);
            return status;
        }

        /// <summary>
        /// Runs a jig: its sampler acquires the typed input; on a changed sample the jig is updated
        /// and drawn. The typed answer ends the drag, so a sample without change ends it too.
        /// </summary>
        public static int zcedJigDrag(ZcEdJig* jig)
        {
            ZcEdJigVtbl* v = *(ZcEdJigVtbl**)jig;
            s_dragAnnounced = false;
            ZcEdJig.DragStatus status = v->sampler(jig);
            if (status == ZcEdJig.DragStatus.NoChange)
                status = ZcEdJig.DragStatus.Normal;
            if (status == ZcEdJig.DragStatus.Normal)
            {
                v->update(jig);
                if (v->drawable != null)
                {
                    void* d = v->drawable(jig);
                    ZcGiDrawableVtbl* dv = *(ZcGiDrawableVtbl**)d;
                    using (HostWorldDraw wd = new HostWorldDraw())
                        dv->worldDraw(d, (ZcGiWorldDraw*)wd.UnmanagedObject);
                }
            }
            int prompt = status == ZcEdJig.DragStatus.Normal ? RTNORM : status == ZcEdJig.DragStatus.Cancel ? RTCAN
                : status == ZcEdJig.DragStatus.Null ? RTNONE : status > ZcEdJig.DragStatus.Normal ? RTKWORD : RTERROR;
            EndDrag(prompt, Point3d.Origin.GetVectorTo(s_dragPoint));
            return (int)status;
        }

        /// <summary>
        /// Reads one sample of a jig: Enter is Null when the controls accept it (2), a keyword is
        /// KW1 + its index, a valid answer is Normal.
        /// </summary>
        private static int Acquire(char* prompt, int controls, char* keywords, Func<string, string> accept)
        {
            BeginDrag(prompt);
            Keywords kw = new Keywords(keywords == null ? null : new string(keywords));
            while (true)
            {
                string line = CommandLine.Prompt(new string(prompt));
                if (line == null)
                    return (int)ZcEdJig.DragStatus.Cancel;
                if (line.Length == 0)
                {
                    if ((controls & 2) != 0)
                        return (int)ZcEdJig.DragStatus.Null;
                    continue;
                }
                int k = kw.Match(line);
                if (k >= 0)
                    return (int)ZcEdJig.DragStatus.KW1 + k;
                string error = accept(line);
                if (error == null)
                    return (int)ZcEdJig.DragStatus.Normal;
                if (error.Length > 0)
                    CommandLine.Write(error + NL);
            }
        }

        public static int zcedJigAcquirePoint(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result)
        {
            return Acquire(prompt, controls, keywords, text =>
            {
                Point3d p;
                if (!TryPoint(text, out p))
                    return "Invalid point.";
                if (!InputPoint(ref p))
                    return "";
                s_dragPoint = p;
                result[0] = p.X;
                result[1] = p.Y;
                result[2] = p.Z;
                return null;
            });
        }

        /// <summary>A distance typed, or a point measured from the base point (else the last point).</summary>
        public static int zcedJigAcquireDist(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result)
        {
            return AcquireScalar(prompt, controls, keywords, basePoint, result, (from, to) => from.DistanceTo(to), false);
        }

        /// <summary>An angle typed in degrees, or the direction from the base point (else the last point).</summary>
        public static int zcedJigAcquireAngle(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result)
        {
            return AcquireScalar(prompt, controls, keywords, basePoint, result, (from, to) => Normalize(Math.Atan2(to.Y - from.Y, to.X - from.X)), true);
        }

        private static int AcquireScalar(char* prompt, int controls, char* keywords, ZcGePoint3d* basePoint, double* result, Func<Point3d, Point3d, double> measure, bool angle)
        {
            Point3d from = basePoint != null ? ToManaged(basePoint) : (Point3d)SysVars.Get("LASTPOINT");
            return Acquire(prompt, controls, keywords, text =>
            {
                double value;
                Point3d p;
                if (TryNumber(text, out value))
                    value = angle ? Normalize(value * Math.PI / 180) : value;
                else if (TryPoint(text, out p))
                {
                    if (!InputPoint(ref p))
                        return "";
                    s_dragPoint = p;
                    value = measure(from, p);
                }
                else
                    return "Requires numeric value or a point.";
                if (value == 0 && (controls & 32) != 0)
                    return "Requires a nonzero value.";
                if (value < 0 && (controls & 64) != 0)
                    return "Requires a positive value.";
                *result = value;
                return null;
            });
        }

        public static int zcedJigAcquireString(char* prompt, int controls, char* keywords, char* result, int size)
        {
            return Acquire(prompt, controls, keywords, text =>
            {
                CopyText(text, result, size);
                return null;
            });
        }
    }
}
