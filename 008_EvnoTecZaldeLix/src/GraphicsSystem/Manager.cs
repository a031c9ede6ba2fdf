using System; 
using System.Drawing; 
using System.Runtime.InteropServices; 
using EvnoTec.ZaldeLix.Runtime; 

namespace EvnoTec.ZaldeLix.GraphicsSystem {
    //
    // Summary:
    //     Reference to the core GS system or manager. Main entrance to the GS library.
    [Wrapper("AcGsManager")]
    public partial class Manager : DisposableWrapper {
        /// <summary>
        /// Null until the first AddReactor call. It is then reused by all four events.
        /// </summary>
        internal unsafe CGsReactorImpl* mpGsRctrImp;

        internal ConfigWasModifiedEventHandler mConfWasModiEvent;
        internal GsToBeUnloadedEventHandler mGsToUnloadEvent;
        internal ViewToBeDestroyedEventHandler mViewToDestroyEvent;
        internal ViewWasCreatedEventHandler mViewWasNewEvent;

        /// <summary>
        /// Pattern shared by all four events. AddReactor runs only when the first handler is added,
        /// and RemoveReactor only when a removal leaves no handler. Each event passes its own
        /// value: 8 here, and 4, 2 and 1 for the others.
        /// </summary>
        public event ConfigWasModifiedEventHandler ConfigWasModified {
            add {
                if (mConfWasModiEvent == null)
                    AddReactor(8);
                mConfWasModiEvent += value;
            }
            remove {
                mConfWasModiEvent -= value;
                if (mConfWasModiEvent == null)
                    RemoveReactor(8);
            }
        }
        //
        // Summary:
        //     Occurs when the GS system charged to unload. This event occurs after the EvnoTec.ZaldeLix.GraphicsSystem.Manager.ViewToBeDestroyed
        //     event.
        public event GsToBeUnloadedEventHandler GsToBeUnloaded {
            add {
                if (mGsToUnloadEvent == null)
                    AddReactor(4);
                mGsToUnloadEvent += value;
            }
            remove {
                mGsToUnloadEvent -= value;
                if (mGsToUnloadEvent == null)
                    RemoveReactor(4);
            }
        }
        //
        // Summary:
        //     Occurs when a EvnoTec.ZaldeLix.GraphicsSystem.View object is about to be destroyed.
        //     This event occurs before the EvnoTec.ZaldeLix.GraphicsSystem.Manager.GsToBeUnloaded
        //     event.
        public event ViewToBeDestroyedEventHandler ViewToBeDestroyed {
            add {
                if (mViewToDestroyEvent == null)
                    AddReactor(2);
                mViewToDestroyEvent += value;
            }
            remove {
                mViewToDestroyEvent -= value;
                if (mViewToDestroyEvent == null)
                    RemoveReactor(2);
            }
        }
        //
        // Summary:
        //     Occurs after a EvnoTec.ZaldeLix.GraphicsSystem.View is created.
        public event ViewWasCreatedEventHandler ViewWasCreated {
            add {
                if (mViewWasNewEvent == null)
                    AddReactor(1);
                mViewWasNewEvent += value;
            }
            remove {
                mViewWasNewEvent -= value;
                if (mViewWasNewEvent == null)
                    RemoveReactor(1);
            }
        }

        internal unsafe ZcGsManager* GetImpObj() {
            return (ZcGsManager*)this.UnmanagedObject.ToPointer();
        }

        /// <summary>
        /// Passes false to the base, so this wrapper does not own the native manager.
        /// </summary>
        protected internal Manager(IntPtr unmanagedPointer)
            : base(unmanagedPointer, false) {
        }

        /// <summary>
        /// Allocates the shared native reactor on first use, then passes flag for the event being
        /// hooked. The 16-byte buffer is freed here only if ConstructGsReactor throws; on success the returned
        /// pointer is kept in mpGsRctrImp.
        /// </summary>
        internal unsafe void AddReactor(int flag) {
            if (mpGsRctrImp == null) {
                CGsReactorImpl* pReactorImp = (CGsReactorImpl*)global::Module1.@new(16u); //sizeof(CGsReactorImpl)
                if (pReactorImp != null) {
                    try {
                        mpGsRctrImp = global::Module1.ConstructGsReactor(pReactorImp, this);
                    }
                    catch (System.Exception) {
                        // Frees the raw allocation before rethrowing so a failed setup does not
                        // leak it. A bare throw keeps the original stack trace.
                        global::Module1.delete(pReactorImp);
                        throw;
                    }
                }
                else {
                    mpGsRctrImp = null;
                }

            }
            global::Module1.GsReactorAddFlag(mpGsRctrImp, (int)flag);
        }

        /// <summary>
        /// Clears the flag of an event whose last handler went; with no flag left, the native reactor
        /// leaves the GS system and is freed, so the next AddReactor makes a new one.
        /// </summary>
        internal unsafe void RemoveReactor(int flag) {
            if (mpGsRctrImp != null && global::Module1.GsReactorRemoveFlag(mpGsRctrImp, flag)) {
                global::Module1.DestroyGsReactor(mpGsRctrImp);
                mpGsRctrImp = null;
            }
        }

        /// <summary>
        /// These raisers are called for native notifications. Each one does nothing when no handler
        /// is attached.
        /// </summary>
        internal void ConfWasModi(EventArgs e) {
            if (mConfWasModiEvent != null)
                mConfWasModiEvent(this, e);
        }

        internal void GsToUnload(EventArgs e) {
            if (mGsToUnloadEvent != null)
                mGsToUnloadEvent(this, e);
        }

        internal void ViewToDestroy(ViewEventArgs e) {
            if (mViewToDestroyEvent != null)
                mViewToDestroyEvent(this, e);
        }

        internal void viewWasNew(ViewEventArgs e) {
            if (mViewWasNewEvent != null)
                mViewWasNewEvent(this, e);
        }
        //
        // Summary:
        //     Gets a GS view of a viewport. For internal use only.
        //
        // Parameters:
        //   viewportNumber:
        //     An viewport index number. The first viewport starts at 1 and is incremental.
        //
        // Returns:
        //     Returns View, or returns null if viewportNumber doesn't exist or can't be created.
        public unsafe View GetGsView(int viewportNumber, [MarshalAs(UnmanagedType.U1)] Boolean createIfNone) {
            // viewportNumber starts at 1. A null native result becomes a null return rather than a
            // wrapper.
            ZcGsView* pView = global::Module1.zcgsGetGsView(viewportNumber, createIfNone);
            if (pView != null) {
                IntPtr ptr = new IntPtr(pView);
                return View.Create(ptr, false, true);
            }
            return null;
        }
        //
        // Summary:
        //     Sets the properties of the view into the viewport. For internal use.
        //
        // Parameters:
        //   view:
        //     Property source view.
        //
        //   viewportNumber:
        //     An viewport index number. The first viewport starts at 1 and is incremental.
        public unsafe void SetViewFromViewport(View view, int viewportNumber) {
            // A null view is passed on as a null native pointer rather than rejected here.
            ZcGsView* pView = null;
            if (view != null) {
                IntPtr ptr = view.UnmanagedObject;
                pView = (ZcGsView*)ptr.ToPointer();
            }
            Interop.CheckBoolean((global::Module1.zcgsGetViewParameters(viewportNumber, pView)));
        }
        //
        // Summary:
        //     Sets the properties of the viewport into the view. For internal use.
        //
        // Parameters:
        //   viewportNumber:
        //     An viewport index number. The first viewport starts at 1 and is incremental.
        //
        //   view:
        //     Property source view.
        //
        //   regenRequired:
        //     True if regen is required. False otherwise.
        //
        //   rescaleRequired:
        //     True if rescale is required. False otherwise.
        //
        //   syncRequired:
        //     True if sync is required. False otherwise.
        public unsafe void SetViewportFromView(int viewportNumber, View view, [MarshalAs(UnmanagedType.U1)] Boolean regenRequired, [MarshalAs(UnmanagedType.U1)] Boolean rescaleRequired, [MarshalAs(UnmanagedType.U1)] Boolean syncRequired) {
            ZcGsView* pView = null;
            if (view != null) {
                IntPtr ptr = view.UnmanagedObject;
                pView = (ZcGsView*)ptr.ToPointer();
            }
            Interop.CheckBoolean(global::Module1.zcgsSetViewParameters(viewportNumber, pView, regenRequired, rescaleRequired, syncRequired));
        }
        //
        // Summary:
        //     Sets the properties of the viewport into the view. For internal use.
        //
        // Parameters:
        //   viewportNumber:
        //     An viewport index number. The first viewport starts at 1 and is incremental.
        //
        //   view:
        //     Property source view.
        public void SetViewportFromView(int viewportNumber, View view) {
            // Convenience overload with no regen, rescale or sync.
            SetViewportFromView(viewportNumber, view, false, false, false);
        }

        /// <summary>
        /// Empty, and the constructor passes false for auto-delete, so this wrapper never frees the
        /// native manager.
        /// </summary>
        protected override void DeleteUnmanagedObject() {
        }
        //
        // Summary:
        //     [Read Only] Gets size of the maximum display output window.
        //
        // Returns:
        //     Size of the display window.
        public Size DisplaySize {
            get {
                return new Size(0, 0);
            }
        }
    }
}
