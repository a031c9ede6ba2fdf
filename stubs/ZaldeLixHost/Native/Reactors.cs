// Stand-in for the CAD program's reactor interfaces (not rebuilt here): a reactor is a block whose
// first slot points to a table of entry points, which the host calls with the reactor itself, as
// a C++ host calls a reactor's virtual functions. An entry left null is not called. The entries are
// kept as void* (Mono 6.8 cannot lay out function-pointer fields) and cast where they are called;
// each comment gives the entry's shape.
using System;
using System.Collections.Generic;

namespace ZaldeLix.Host
{
    /// <summary>Editor notifications: per document (commands, LISP, open, close) and global.</summary>
    public unsafe struct ZcEditorReactorVtbl
    {
        public void* unknownCommand;  // (void*, char*, void*, void)
        public void* commandWillStart;  // (void*, char*, void)
        public void* commandEnded;  // (void*, char*, void)
        public void* commandCancelled;  // (void*, char*, void)
        public void* commandFailed;  // (void*, char*, void)
        public void* lispWillStart;  // (void*, char*, void)
        public void* lispEnded;  // (void*, void)
        public void* lispCancelled;  // (void*, void)
        public void* beginDwgOpen;  // (void*, char*, void)
        public void* endDwgOpen;  // (void*, char*, ZcDbDatabase*, void)
        public void* beginClose;  // (void*, ZcDbDatabase*, void)
        public void* docCloseAborted;  // (void*, ZcDbDatabase*, void)
        public void* docCloseWillStart;  // (void*, ZcDbDatabase*, void)
        public void* pickfirstModified;  // (void*, void)
        public void* viewChanged;  // (void*, void)
        public void* sysVarWillChange;  // (void*, char*, void)
        public void* sysVarChanged;  // (void*, char*, bool, void)
        public void* beginQuit;  // (void*, void)
        public void* quitWillStart;  // (void*, void)
        public void* quitAborted;  // (void*, void)
    }

    /// <summary>Document-manager notifications.</summary>
    public unsafe struct ZcApDocManagerReactorVtbl
    {
        public void* documentCreateStarted;  // (void*, ZcApDocument*, void)
        public void* documentCreated;  // (void*, ZcApDocument*, void)
        public void* documentToBeDestroyed;  // (void*, ZcApDocument*, void)
        public void* documentDestroyed;  // (void*, char*, void)
        public void* documentCreateCanceled;  // (void*, ZcApDocument*, void)
        public void* documentLockModeWillChange;  // (void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void)
        public void* documentLockModeChangeVetoed;  // (void*, ZcApDocument*, char*, void)
        public void* documentLockModeChanged;  // (void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void)
        public void* documentBecameCurrent;  // (void*, ZcApDocument*, void)
        public void* documentToBeActivated;  // (void*, ZcApDocument*, void)
        public void* documentToBeDeactivated;  // (void*, ZcApDocument*, void)
        public void* documentActivationChanged;  // (void*, bool, void)
        public void* documentActivated;  // (void*, ZcApDocument*, void)
    }

    /// <summary>The reactors registered with the host, and the veto raised while one is notified.</summary>
    public static unsafe class Reactors
    {
        public static readonly List<IntPtr> Editor = new List<IntPtr>();
        public static readonly List<IntPtr> DocManager = new List<IntPtr>();
        public static bool Vetoed;

        public static ZcEditorReactorVtbl* EditorVtbl(IntPtr reactor) => *(ZcEditorReactorVtbl**)reactor;
        public static ZcApDocManagerReactorVtbl* DocManagerVtbl(IntPtr reactor) => *(ZcApDocManagerReactorVtbl**)reactor;

        /// <summary>Calls an entry on every global editor reactor and on the document's own ones.</summary>
        public static void EachEditor(HostDocument doc, Action<IntPtr, IntPtr> call)
        {
            foreach (IntPtr r in Editor.ToArray())
                call(r, (IntPtr)EditorVtbl(r));
            if (doc != null)
                foreach (IntPtr r in doc.Reactors.ToArray())
                    call(r, (IntPtr)EditorVtbl(r));
        }

        public static void EachDocManager(Action<IntPtr, IntPtr> call)
        {
            foreach (IntPtr r in DocManager.ToArray())
                call(r, (IntPtr)DocManagerVtbl(r));
        }
    }
}
