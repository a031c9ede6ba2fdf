// Stand-in for the CAD program's document manager (not rebuilt here): open drawings, the current
// one, their lock modes, and the notifications it sends to the reactors registered with it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    public sealed unsafe class HostDocument
    {
        internal readonly List<IntPtr> Reactors = new List<IntPtr>();
        private IntPtr m_fileName;

        internal HostDocument(string name, Database database)
        {
            Database = database;
            Native = NativeBlock.Alloc(this);
            SetName(name);
        }

        public string Name { get; private set; }
        public Database Database { get; }
        public IntPtr Native { get; private set; }
        public ZcApDocument* Pointer => (ZcApDocument*)Native;
        public ZcAp.DocLockMode LockMode { get; internal set; } = ZcAp.DocLockMode.kNotLocked;
        internal readonly Stack<ZcAp.DocLockMode> Locks = new Stack<ZcAp.DocLockMode>();
        internal int DbmodDepth;

        /// <summary>The file name as a string the document owns, as the host API hands it out.</summary>
        internal char* FileName => (char*)m_fileName;

        internal void SetName(string name)
        {
            Name = name;
            if (m_fileName != IntPtr.Zero)
                Marshal.FreeHGlobal(m_fileName);
            m_fileName = Marshal.StringToHGlobalUni(name);
        }

        internal void Release()
        {
            NativeBlock.Free(Native);
            Native = IntPtr.Zero;
        }

        public static HostDocument From(ZcApDocument* doc) => (HostDocument)NativeBlock.Target((IntPtr)doc);
    }

    public static unsafe class DocManager
    {
        private static readonly List<HostDocument> s_documents = new List<HostDocument>();
        private static int s_untitled;

        public static IReadOnlyList<HostDocument> Documents => s_documents;
        public static HostDocument Current { get; private set; }

        /// <summary>Told of each drawing opened or begun, with the file it was read from: the render module reads its scene there.</summary>
        public static Action<HostDocument, string> Opened = (doc, file) => { };
        /// <summary>Told of the drawing that became active, and of each drawing closed: the render module keeps a scene per drawing.</summary>
        public static Action<HostDocument> Activated = doc => { }, Closed = doc => { };

        /// <summary>Opens a drawing file, or a new drawing when the path is null (read from the template when one is named).</summary>
        public static HostDocument Open(string path, string template = null)
        {
            string name = path == null ? "Drawing" + (++s_untitled) + ".dwg" : Path.GetFullPath(path);
            Database db = new Database(path == null, false);
            HostDocument doc = new HostDocument(name, db);
            Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentCreateStarted, r, doc.Pointer));
            HostDocument opener = Current;
            Reactors.EachEditor(opener, (r, v) => CallString(((ZcEditorReactorVtbl*)v)->beginDwgOpen, r, name));
            if (!string.IsNullOrEmpty(path ?? template))
            {
                try
                {
                    db.ReadDwgFile(path ?? template, FileShare.Read, true, null);
                }
                catch (EvnoTec.ZaldeLix.Runtime.Exception)
                {
                    Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentCreateCanceled, r, doc.Pointer));
                    doc.Release();
                    throw;
                }
            }
            Opened(doc, path ?? template);
            Reactors.EachEditor(opener, (r, v) =>
            {
                var f = (delegate*<void*, char*, ZcDbDatabase*, void>)((ZcEditorReactorVtbl*)v)->endDwgOpen;
                if (f != null)
                    fixed (char* s = name) f(r.ToPointer(), s, (ZcDbDatabase*)db.UnmanagedObject);
            });
            s_documents.Add(doc);
            Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentCreated, r, doc.Pointer));
            Activate(doc);
            return doc;
        }

        public static void Activate(HostDocument doc)
        {
            HostDocument old = Current;
            if (old == doc)
                return;
            if (old != null)
                Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentToBeDeactivated, r, old.Pointer));
            Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentToBeActivated, r, doc.Pointer));
            Current = doc;
            HostApplicationServices.WorkingDatabase = doc?.Database;
            if (doc != null)
            {
                Activated(doc);
                Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentActivated, r, doc.Pointer));
                Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentBecameCurrent, r, doc.Pointer));
            }
        }

        /// <summary>
        /// Closes a drawing, saving it first when a file name is given. A reactor may veto the
        /// close while it is told that the close begins; then the document stays open.
        /// </summary>
        public static bool Close(HostDocument doc, string saveAs) => Close(doc, saveAs, false);

        private static bool Close(HostDocument doc, string saveAs, bool force)
        {
            ZcDbDatabase* db = (ZcDbDatabase*)doc.Database.UnmanagedObject;
            Reactors.Vetoed = false;
            if (!force)
                Reactors.EachEditor(doc, (r, v) => { var f = (delegate*<void*, ZcDbDatabase*, void>)((ZcEditorReactorVtbl*)v)->beginClose; if (f != null) f(r.ToPointer(), db); });
            if (Reactors.Vetoed)
            {
                Reactors.Vetoed = false;
                Reactors.EachEditor(doc, (r, v) => { var f = (delegate*<void*, ZcDbDatabase*, void>)((ZcEditorReactorVtbl*)v)->docCloseAborted; if (f != null) f(r.ToPointer(), db); });
                return false;
            }
            Reactors.EachEditor(doc, (r, v) => { var f = (delegate*<void*, ZcDbDatabase*, void>)((ZcEditorReactorVtbl*)v)->docCloseWillStart; if (f != null) f(r.ToPointer(), db); });
            if (saveAs != null)
                doc.Database.SaveAs(saveAs, DwgVersion.Current);
            Reactors.EachDocManager((r, v) => Call(((ZcApDocManagerReactorVtbl*)v)->documentToBeDestroyed, r, doc.Pointer));
            s_documents.Remove(doc);
            doc.Reactors.Clear();
            string name = doc.Name;
            if (Current == doc)
            {
                Current = null;
                HostApplicationServices.WorkingDatabase = null;
            }
            doc.Release();
            Closed(doc);
            Reactors.EachDocManager((r, v) => CallString(((ZcApDocManagerReactorVtbl*)v)->documentDestroyed, r, name));
            if (Current == null && s_documents.Count > 0)
                Activate(s_documents[s_documents.Count - 1]);
            return true;
        }

        /// <summary>
        /// Changes a document's lock mode. The reactors hear that it will change and that it
        /// changed; a veto while it changed restores the old mode and reports the veto.
        /// </summary>
        public static bool Lock(HostDocument doc, ZcAp.DocLockMode mode, string command)
        {
            ZcAp.DocLockMode old = doc.LockMode;
            Reactors.Vetoed = false;
            fixed (char* cmd = command ?? "")
            {
                char* c = cmd;
                Reactors.EachDocManager((r, v) => { var f = (delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)((ZcApDocManagerReactorVtbl*)v)->documentLockModeWillChange; if (f != null) f(r.ToPointer(), doc.Pointer, old, mode, old, c); });
                doc.LockMode = mode;
                Reactors.EachDocManager((r, v) => { var f = (delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)((ZcApDocManagerReactorVtbl*)v)->documentLockModeChanged; if (f != null) f(r.ToPointer(), doc.Pointer, old, mode, mode, c); });
                if (Reactors.Vetoed)
                {
                    Reactors.Vetoed = false;
                    doc.LockMode = old;
                    Reactors.EachDocManager((r, v) => { var f = (delegate*<void*, ZcApDocument*, char*, void>)((ZcApDocManagerReactorVtbl*)v)->documentLockModeChangeVetoed; if (f != null) f(r.ToPointer(), doc.Pointer, c); });
                    return false;
                }
            }
            doc.Locks.Push(old);
            return true;
        }

        public static void Unlock(HostDocument doc, string command)
        {
            if (doc.Locks.Count == 0)
                return;
            ZcAp.DocLockMode back = doc.Locks.Pop();
            ZcAp.DocLockMode cur = doc.LockMode;
            doc.LockMode = back;
            fixed (char* cmd = command ?? "")
            {
                char* c = cmd;
                Reactors.EachDocManager((r, v) => { var f = (delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)((ZcApDocManagerReactorVtbl*)v)->documentLockModeChanged; if (f != null) f(r.ToPointer(), doc.Pointer, cur, back, back, c); });
            }
            Reactors.Vetoed = false;
        }

        /// <summary>Closes every drawing without saving and without asking (the end of a session).</summary>
        public static void CloseAll()
        {
            foreach (HostDocument doc in s_documents.ToArray())
                Close(doc, null, true);
        }

        public static void CallString(void* entry, IntPtr reactor, string text)
        {
            var f = (delegate*<void*, char*, void>)entry;
            if (f == null)
                return;
            fixed (char* s = text ?? "")
                f(reactor.ToPointer(), s);
        }

        private static void Call(void* entry, IntPtr reactor, ZcApDocument* doc)
        {
            var f = (delegate*<void*, ZcApDocument*, void>)entry;
            if (f != null)
                f(reactor.ToPointer(), doc);
        }
    }
}
