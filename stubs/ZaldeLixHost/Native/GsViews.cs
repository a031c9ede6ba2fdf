// Stand-in for the CAD program's graphics system (not rebuilt here): each drawing's viewports and
// the GS views made for them, which take and give back the viewports' view parameters. It tells
// the graphics-system reactors when a view is made or destroyed, when the system unloads (its last
// view gone) and when its configuration was changed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    /// <summary>A viewport of a drawing: what it looks at, from where, and how much of it.</summary>
    public sealed class HostViewport
    {
        public int Number;
        public Point3d Target = new Point3d(6, 4.5, 0);
        public Vector3d Direction = Vector3d.ZAxis;
        public double Width = 12, Height = 9;
        public IntPtr View;

        public override string ToString() => string.Format(CultureInfo.InvariantCulture,
            "Viewport {0}: target {1} direction {2} size {3:0.####} x {4:0.####}", Number, DrawingFile.FormatPoint(Target),
            DrawingFile.FormatPoint(Point3d.Origin + Direction), Width, Height);
    }

    /// <summary>A GS view: a camera (position, target, up) and its field.</summary>
    public sealed class HostGsView
    {
        public Point3d Position = new Point3d(0, 0, 1), Target;
        public Vector3d UpVector = Vector3d.YAxis;
        public double FieldWidth = 1, FieldHeight = 1;
    }

    public static unsafe class GsSystem
    {
        private static readonly Dictionary<HostDocument, List<HostViewport>> s_viewports = new Dictionary<HostDocument, List<HostViewport>>();
        private static readonly Dictionary<HostDocument, IntPtr> s_managers = new Dictionary<HostDocument, IntPtr>();
        private static IntPtr s_documentReactor;

        /// <summary>Whether the graphics system is loaded: from its first view until its last is gone.</summary>
        public static bool Loaded { get; private set; }

        /// <summary>The configuration 3DCONFIG sets.</summary>
        public static bool SmoothDisplay { get; private set; } = true;

        /// <summary>A drawing's viewports: one at first.</summary>
        public static List<HostViewport> Viewports(HostDocument doc)
        {
            List<HostViewport> list;
            if (!s_viewports.TryGetValue(doc, out list))
            {
                WatchDocuments();
                s_viewports.Add(doc, list = new List<HostViewport> { new HostViewport { Number = 1 } });
            }
            return list;
        }

        /// <summary>A drawing's GS manager, made on first use; it goes with the drawing.</summary>
        public static ZcGsManager* Manager(HostDocument doc)
        {
            IntPtr m;
            if (!s_managers.TryGetValue(doc, out m))
            {
                WatchDocuments();
                s_managers.Add(doc, m = NativeBlock.Alloc(doc));
            }
            return (ZcGsManager*)m;
        }

        private static HostViewport Find(int number)
        {
            HostDocument doc = DocManager.Current;
            return doc == null ? null : Viewports(doc).FirstOrDefault(v => v.Number == number);
        }

        /// <summary>The current drawing's view of a viewport; with createIfNone a missing view is made.</summary>
        public static ZcGsView* GetView(int number, bool createIfNone)
        {
            HostViewport vp = Find(number);
            if (vp == null || (vp.View == IntPtr.Zero && !createIfNone))
                return null;
            if (vp.View == IntPtr.Zero)
            {
                vp.View = NativeBlock.Alloc(new HostGsView());
                Loaded = true;
                ZcGsView* made = (ZcGsView*)vp.View;
                PlotReactors.Each(PlotReactors.Gs, (r, v) => { var f = (delegate*<void*, ZcGsView*, void>)((ZcGsReactorVtbl*)v)->viewWasCreated; if (f != null) f((void*)r, made); });
            }
            return (ZcGsView*)vp.View;
        }

        /// <summary>Copies a viewport's parameters into a view; false for no such viewport or view.</summary>
        public static bool GetViewParameters(int number, ZcGsView* view)
        {
            HostViewport vp = Find(number);
            HostGsView gs = NativeBlock.Target((IntPtr)view) as HostGsView;
            if (vp == null || gs == null)
                return false;
            gs.Target = vp.Target;
            gs.Position = vp.Target + vp.Direction;
            gs.UpVector = Vector3d.YAxis;
            gs.FieldWidth = vp.Width;
            gs.FieldHeight = vp.Height;
            return true;
        }

        /// <summary>Copies a view's parameters into a viewport; false for no such viewport or view.</summary>
        public static bool SetViewParameters(int number, ZcGsView* view)
        {
            HostViewport vp = Find(number);
            HostGsView gs = NativeBlock.Target((IntPtr)view) as HostGsView;
            if (vp == null || gs == null)
                return false;
            vp.Target = gs.Target;
            vp.Direction = gs.Position - gs.Target;
            vp.Width = gs.FieldWidth;
            vp.Height = gs.FieldHeight;
            return true;
        }

        /// <summary>Gives the current drawing n viewports; new ones look where viewport 1 looks.</summary>
        public static void SetViewportCount(HostDocument doc, int count)
        {
            List<HostViewport> list = Viewports(doc);
            HostViewport first = list[0];
            while (list.Count < count)
                list.Add(new HostViewport { Number = list.Count + 1, Target = first.Target, Direction = first.Direction, Width = first.Width, Height = first.Height });
            while (list.Count > Math.Max(count, 1))
            {
                DestroyView(list[list.Count - 1]);
                list.RemoveAt(list.Count - 1);
            }
            UnloadIfUnused();
        }

        /// <summary>The configuration was changed: the reactors hear of it.</summary>
        public static void Configure(bool smoothDisplay)
        {
            SmoothDisplay = smoothDisplay;
            PlotReactors.Each(PlotReactors.Gs, (r, v) => { var f = (delegate*<void*, void>)((ZcGsReactorVtbl*)v)->configWasModified; if (f != null) f((void*)r); });
        }

        private static void DestroyView(HostViewport vp)
        {
            if (vp.View == IntPtr.Zero)
                return;
            ZcGsView* view = (ZcGsView*)vp.View;
            PlotReactors.Each(PlotReactors.Gs, (r, v) => { var f = (delegate*<void*, ZcGsView*, void>)((ZcGsReactorVtbl*)v)->viewToBeDestroyed; if (f != null) f((void*)r, view); });
            NativeBlock.Free(vp.View);
            vp.View = IntPtr.Zero;
        }

        /// <summary>The graphics system unloads when its last view is gone.</summary>
        private static void UnloadIfUnused()
        {
            if (!Loaded || s_viewports.Values.Any(list => list.Any(vp => vp.View != IntPtr.Zero)))
                return;
            Loaded = false;
            PlotReactors.Each(PlotReactors.Gs, (r, v) => { var f = (delegate*<void*, ZcGsClassFactory*, void>)((ZcGsReactorVtbl*)v)->gsToBeUnloaded; if (f != null) f((void*)r, null); });
        }

        /// <summary>The graphics system follows the document manager: a closing drawing's views go.</summary>
        private static void WatchDocuments()
        {
            if (s_documentReactor != IntPtr.Zero)
                return;
            ZcApDocManagerReactorVtbl* vtbl = (ZcApDocManagerReactorVtbl*)Native.Allocate((ulong)sizeof(ZcApDocManagerReactorVtbl));
            vtbl->documentToBeDestroyed = (delegate*<void*, ZcApDocument*, void>)&DocumentToBeDestroyed;
            s_documentReactor = (IntPtr)Native.Allocate((ulong)IntPtr.Size);
            *(ZcApDocManagerReactorVtbl**)s_documentReactor = vtbl;
            Native.zcapDocManagerAddReactor((void*)s_documentReactor);
        }

        private static void DocumentToBeDestroyed(void* reactor, ZcApDocument* pDoc)
        {
            HostDocument doc = HostDocument.From(pDoc);
            List<HostViewport> list;
            if (doc != null && s_viewports.TryGetValue(doc, out list))
            {
                foreach (HostViewport vp in list)
                    DestroyView(vp);
                s_viewports.Remove(doc);
                UnloadIfUnused();
            }
            IntPtr m;
            if (doc != null && s_managers.TryGetValue(doc, out m))
            {
                NativeBlock.Free(m);
                s_managers.Remove(doc);
            }
        }
    }
}
