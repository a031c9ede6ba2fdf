// Stand-in for the CAD program's reactor interfaces (not rebuilt here): a reactor is a block whose
// first slot points to a table of entry points, which the host calls with the reactor itself, as
// a C++ host calls a reactor's virtual functions. An entry left null is not called.
using System;
using System.Collections.Generic;

namespace ZaldeLix.Host
{
    /// <summary>Editor notifications: per document (commands, LISP, open, close) and global.</summary>
    public unsafe struct ZcEditorReactorVtbl
    {
        public delegate*<void*, char*, void*, void> unknownCommand;
        public delegate*<void*, char*, void> commandWillStart;
        public delegate*<void*, char*, void> commandEnded;
        public delegate*<void*, char*, void> commandCancelled;
        public delegate*<void*, char*, void> commandFailed;
        public delegate*<void*, char*, void> lispWillStart;
        public delegate*<void*, void> lispEnded;
        public delegate*<void*, void> lispCancelled;
        public delegate*<void*, char*, void> beginDwgOpen;
        public delegate*<void*, char*, ZcDbDatabase*, void> endDwgOpen;
        public delegate*<void*, ZcDbDatabase*, void> beginClose;
        public delegate*<void*, ZcDbDatabase*, void> docCloseAborted;
        public delegate*<void*, ZcDbDatabase*, void> docCloseWillStart;
        public delegate*<void*, void> pickfirstModified;
        public delegate*<void*, void> viewChanged;
        public delegate*<void*, char*, void> sysVarWillChange;
        public delegate*<void*, char*, bool, void> sysVarChanged;
        public delegate*<void*, void> beginQuit;
        public delegate*<void*, void> quitWillStart;
        public delegate*<void*, void> quitAborted;
    }

    /// <summary>Document-manager notifications.</summary>
    public unsafe struct ZcApDocManagerReactorVtbl
    {
        public delegate*<void*, ZcApDocument*, void> documentCreateStarted;
        public delegate*<void*, ZcApDocument*, void> documentCreated;
        public delegate*<void*, ZcApDocument*, void> documentToBeDestroyed;
        public delegate*<void*, char*, void> documentDestroyed;
        public delegate*<void*, ZcApDocument*, void> documentCreateCanceled;
        public delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void> documentLockModeWillChange;
        public delegate*<void*, ZcApDocument*, char*, void> documentLockModeChangeVetoed;
        public delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void> documentLockModeChanged;
        public delegate*<void*, ZcApDocument*, void> documentBecameCurrent;
        public delegate*<void*, ZcApDocument*, void> documentToBeActivated;
        public delegate*<void*, ZcApDocument*, void> documentToBeDeactivated;
        public delegate*<void*, bool, void> documentActivationChanged;
        public delegate*<void*, ZcApDocument*, void> documentActivated;
    }

    /// <summary>The reactors registered with the host, and the veto raised while one is notified.</summary>
    public static unsafe class Reactors
    {
        internal static readonly List<IntPtr> Editor = new List<IntPtr>();
        internal static readonly List<IntPtr> DocManager = new List<IntPtr>();
        internal static bool Vetoed;

        internal static ZcEditorReactorVtbl* EditorVtbl(IntPtr reactor) => *(ZcEditorReactorVtbl**)reactor;
        internal static ZcApDocManagerReactorVtbl* DocManagerVtbl(IntPtr reactor) => *(ZcApDocManagerReactorVtbl**)reactor;

        /// <summary>Calls an entry on every global editor reactor and on the document's own ones.</summary>
        internal static void EachEditor(HostDocument doc, Action<IntPtr, IntPtr> call)
        {
            foreach (IntPtr r in Editor.ToArray())
                call(r, (IntPtr)EditorVtbl(r));
            if (doc != null)
                foreach (IntPtr r in doc.Reactors.ToArray())
                    call(r, (IntPtr)EditorVtbl(r));
        }

        internal static void EachDocManager(Action<IntPtr, IntPtr> call)
        {
            foreach (IntPtr r in DocManager.ToArray())
                call(r, (IntPtr)DocManagerVtbl(r));
        }
    }
}
