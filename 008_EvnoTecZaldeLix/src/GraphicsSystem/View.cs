using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.GraphicsSystem {
    //
    // Summary:
    //     A view of the GS system, which shows a viewport.
    [Wrapper("AcGsView")]
    public class View : DisposableWrapper {
        private static readonly Dictionary<IntPtr, WeakReference> sWrappers = new Dictionary<IntPtr, WeakReference>();

        internal unsafe ZcGsView* GetImpObj() {
            return (ZcGsView*)this.UnmanagedObject.ToPointer();
        }

        protected internal View(IntPtr unmanagedPointer, bool autoDelete)
            : base(unmanagedPointer, autoDelete) {
        }

        /// <summary>
        /// Wraps a native view. With reuse, a native view that still has a live wrapper gets that
        /// wrapper back, so the view of an event and the view GetGsView gives are one object.
        /// </summary>
        public static View Create(IntPtr unmanagedPointer, bool autoDelete, bool reuse) {
            WeakReference known;
            View view;
            if (reuse && sWrappers.TryGetValue(unmanagedPointer, out known) && (view = known.Target as View) != null && !view.IsDisposed)
                return view;
            view = new View(unmanagedPointer, autoDelete);
            if (reuse)
                sWrappers[unmanagedPointer] = new WeakReference(view);
            return view;
        }
    }
}
