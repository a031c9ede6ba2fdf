/*
 * Wraps the host's set of open documents: the active one, the count, enumeration, creating and
 * opening drawings, and running a callback in the application context. The constructor creates one
 * native document-manager reactor and gives it this collection. Each public event owns one
 * power-of-two bit in that reactor's flags, set when the event gets its first handler and cleared
 * when it loses its last; the internal Fire methods invoke the handlers. mDocuments maps native
 * document pointers to Document wrappers. The file also holds the lock-mode event data and the
 * iterator that GetEnumerator returns.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    /// <summary>
    /// The open documents of the application. It keeps one Document wrapper per native document
    /// and raises its events from the one native document-manager reactor, which it creates on
    /// the first subscription; each event owns a bit of the reactor's flags.
    /// </summary>
    [Wrapper("AcApDocManager")]
    public sealed unsafe class DocumentCollection : IEnumerable
    {
        /// <summary>
        /// Keyed by the native document's address, so a pointer has at most one wrapper here;
        /// AddDocument for a key already present replaces the old wrapper.
        /// </summary>
        private readonly Dictionary<IntPtr, Document> mDocuments = new Dictionary<IntPtr, Document>();
        /// <summary>
        /// Set once in the constructor and never replaced in this class, so every flag call below
        /// targets the same reactor.
        /// </summary>
        private MgDocMangerReactorImp* mReactor;

        /// <summary>
        /// The 36 bytes from Module1.@new go to DocManagerReactorCreate together with this
        /// collection, and its result is kept as the reactor.
        /// </summary>
        internal DocumentCollection()
        {
            // Registered from the start: besides raising events, the reactor drops the wrapper of
            // each document the host destroys.
            mReactor = Module1.DocManagerReactorCreate((MgDocMangerReactorImp*)Module1.@new(36u), this);
        }

        public Document MdiActiveDocument
        {
            get
            {
                // Null when the host reports no current document; otherwise the wrapper comes from
                // Document.Create, not from mDocuments in this class.
                ZcApDocument* doc = Module1.zcapCurDocument();
                return doc == null ? null : Document.Create(doc);
            }
            set
            {
                // A null value throws before any native activation call is made.
                if (value == null)
                    throw new ArgumentNullException();
                Module1.zcapDocumentActivate(value.GetImpObj());
            }
        }

        public Document CurrentDocument => MdiActiveDocument;

        /// <summary>
        /// Counts the host's documents directly, not the wrappers held in mDocuments.
        /// </summary>
        public int Count => Module1.zcapDocumentCount();

        /// <summary>
        /// Each call starts a fresh native iterator, owned by the returned DocumentIterator, whose
        /// DeleteUnmanagedObject deletes it.
        /// </summary>
        public IEnumerator GetEnumerator() => new DocumentIterator(Module1.zcapDocumentIteratorCreate());

        /// <summary>Opens a new drawing, with the template's contents when one is named, and makes it current.</summary>
        public Document Add(string templateFileName)
        {
            // A null template name pins to a null pointer and goes to zcapDocumentNew as is;
            // unlike Open, no argument check is made.
            fixed (char* template = templateFileName)
                return Document.Create(Module1.zcapDocumentNew(template));
        }

        /// <summary>Opens a drawing file and makes it current.</summary>
        public Document Open(string fileName)
        {
            // Checked here because fixed on a null string would otherwise pass a null pointer to
            // the native open.
            if (fileName == null)
                throw new ArgumentNullException(nameof(fileName));
            fixed (char* name = fileName)
                return Document.Create(Module1.zcapDocumentOpen(name));
        }

        /// <summary>Runs the callback in the application's context, outside any document's command.</summary>
        public void ExecuteInApplicationContext(ExecuteInApplicationContextCallback callback, object data)
        {
            // The callback and its data travel together in one object, since _mgDocCB receives
            // only a raw pointer; the GCHandle keeps that object reachable while native code holds
            // just that pointer.
            MgDocCBData cbData = new MgDocCBData(callback, data);
            Module1._mgDocCB(System.Runtime.InteropServices.GCHandle.ToIntPtr(System.Runtime.InteropServices.GCHandle.Alloc(cbData)).ToPointer());
        }

        internal Document LookupDocument(ZcApDocument* doc)
        {
            Document wrapper;
            // An unknown pointer, null included, gives null rather than throwing.
            return mDocuments.TryGetValue((IntPtr)doc, out wrapper) ? wrapper : null;
        }

        internal void AddDocument(ZcApDocument* doc, Document wrapper)
        {
            mDocuments[(IntPtr)doc] = wrapper;
        }

        internal void RemoveDocument(ZcApDocument* doc)
        {
            // Removing a pointer that has no wrapper does nothing.
            mDocuments.Remove((IntPtr)doc);
        }

        private void addReactorFlag(int flag)
        {
            // Sets one event's bit on the shared reactor; only the add accessors below call it.
            Module1.DocManagerReactorAddFlag(mReactor, flag);
        }

        private void removeReactorFlag(int flag)
        {
            // Clears one event's bit; only the remove accessors below call it.
            Module1.DocManagerReactorRemoveFlag(mReactor, flag);
        }

        /// <summary>
        /// The accessors test these fields against null to decide whether an event's bit must be
        /// set or cleared.
        /// </summary>
        private DocumentCollectionEventHandler mEDocumentCreateStarted, mEDocumentCreated, mEDocumentToBeDestroyed, mEDocumentCreationCanceled;
        private DocumentCollectionEventHandler mEDocumentBecameCurrent, mEDocumentToBeActivated, mEDocumentToBeDeactivated, mEDocumentActivated;
        private DocumentDestroyedEventHandler mEDocumentDestroyed;
        private DocumentLockModeWillChangeEventHandler mEDocumentLockModeWillChange;
        private DocumentLockModeChangeVetoedEventHandler mEDocumentLockModeChangeVetoed;
        private DocumentLockModeChangedEventHandler mEDocumentLockModeChanged;
        private DocumentActivationChangedEventHandler mEDocumentActivationChanged;

        public event DocumentCollectionEventHandler DocumentCreateStarted
        {
            // The bit is set before the handler is stored, and only while the list is still null,
            // so a second handler changes no flags.
            add { if (mEDocumentCreateStarted == null) addReactorFlag(16); mEDocumentCreateStarted += value; }
            // The handler is removed first and the null test comes after, so the bit goes only
            // with the last handler. Removing from an already empty list calls removeReactorFlag
            // again.
            remove { mEDocumentCreateStarted -= value; if (mEDocumentCreateStarted == null) removeReactorFlag(16); }
        }

        public event DocumentCollectionEventHandler DocumentCreated
        {
            // Example: two handlers added to DocumentCreated set bit 32 once. Removing the first
            // leaves the list non-null, and only removing the second clears bit 32.
            add { if (mEDocumentCreated == null) addReactorFlag(32); mEDocumentCreated += value; }
            remove { mEDocumentCreated -= value; if (mEDocumentCreated == null) removeReactorFlag(32); }
        }

        public event DocumentCollectionEventHandler DocumentToBeDestroyed
        {
            add { if (mEDocumentToBeDestroyed == null) addReactorFlag(64); mEDocumentToBeDestroyed += value; }
            remove { mEDocumentToBeDestroyed -= value; if (mEDocumentToBeDestroyed == null) removeReactorFlag(64); }
        }

        public event DocumentDestroyedEventHandler DocumentDestroyed
        {
            // DocumentDestroyed takes bit 8, below the creation bits 16 to 128, so bits follow
            // this mapping and not the order the events are declared in.
            add { if (mEDocumentDestroyed == null) addReactorFlag(8); mEDocumentDestroyed += value; }
            remove { mEDocumentDestroyed -= value; if (mEDocumentDestroyed == null) removeReactorFlag(8); }
        }

        public event DocumentCollectionEventHandler DocumentCreationCanceled
        {
            add { if (mEDocumentCreationCanceled == null) addReactorFlag(128); mEDocumentCreationCanceled += value; }
            remove { mEDocumentCreationCanceled -= value; if (mEDocumentCreationCanceled == null) removeReactorFlag(128); }
        }

        public event DocumentLockModeWillChangeEventHandler DocumentLockModeWillChange
        {
            // The lock-mode events hold the three lowest bits: 1 for Changed, 2 for WillChange and
            // 4 for ChangeVetoed.
            add { if (mEDocumentLockModeWillChange == null) addReactorFlag(2); mEDocumentLockModeWillChange += value; }
            remove { mEDocumentLockModeWillChange -= value; if (mEDocumentLockModeWillChange == null) removeReactorFlag(2); }
        }

        public event DocumentLockModeChangeVetoedEventHandler DocumentLockModeChangeVetoed
        {
            add { if (mEDocumentLockModeChangeVetoed == null) addReactorFlag(4); mEDocumentLockModeChangeVetoed += value; }
            remove { mEDocumentLockModeChangeVetoed -= value; if (mEDocumentLockModeChangeVetoed == null) removeReactorFlag(4); }
        }

        public event DocumentLockModeChangedEventHandler DocumentLockModeChanged
        {
            add { if (mEDocumentLockModeChanged == null) addReactorFlag(1); mEDocumentLockModeChanged += value; }
            remove { mEDocumentLockModeChanged -= value; if (mEDocumentLockModeChanged == null) removeReactorFlag(1); }
        }

        public event DocumentCollectionEventHandler DocumentBecameCurrent
        {
            // The activation events use 256 through 4096, so the thirteen events cover the bits 1
            // to 4096 with no overlap.
            add { if (mEDocumentBecameCurrent == null) addReactorFlag(256); mEDocumentBecameCurrent += value; }
            remove { mEDocumentBecameCurrent -= value; if (mEDocumentBecameCurrent == null) removeReactorFlag(256); }
        }

        public event DocumentCollectionEventHandler DocumentToBeActivated
        {
            add { if (mEDocumentToBeActivated == null) addReactorFlag(512); mEDocumentToBeActivated += value; }
            remove { mEDocumentToBeActivated -= value; if (mEDocumentToBeActivated == null) removeReactorFlag(512); }
        }

        public event DocumentCollectionEventHandler DocumentToBeDeactivated
        {
            add { if (mEDocumentToBeDeactivated == null) addReactorFlag(1024); mEDocumentToBeDeactivated += value; }
            remove { mEDocumentToBeDeactivated -= value; if (mEDocumentToBeDeactivated == null) removeReactorFlag(1024); }
        }

        public event DocumentActivationChangedEventHandler DocumentActivationChanged
        {
            add { if (mEDocumentActivationChanged == null) addReactorFlag(2048); mEDocumentActivationChanged += value; }
            remove { mEDocumentActivationChanged -= value; if (mEDocumentActivationChanged == null) removeReactorFlag(2048); }
        }

        public event DocumentCollectionEventHandler DocumentActivated
        {
            add { if (mEDocumentActivated == null) addReactorFlag(4096); mEDocumentActivated += value; }
            remove { mEDocumentActivated -= value; if (mEDocumentActivated == null) removeReactorFlag(4096); }
        }

        /// <summary>
        /// Each Fire method reads its field once through ?. and does nothing when no handler is
        /// attached; the sender is always this collection.
        /// </summary>
        internal void FireDocumentCreateStarted(DocumentCollectionEventArgs e) => mEDocumentCreateStarted?.Invoke(this, e);
        internal void FireDocumentCreated(DocumentCollectionEventArgs e) => mEDocumentCreated?.Invoke(this, e);
        internal void FireDocumentToBeDestroyed(DocumentCollectionEventArgs e) => mEDocumentToBeDestroyed?.Invoke(this, e);
        internal void FireDocumentDestroyed(DocumentDestroyedEventArgs e) => mEDocumentDestroyed?.Invoke(this, e);
        internal void FireDocumentCreationCanceled(DocumentCollectionEventArgs e) => mEDocumentCreationCanceled?.Invoke(this, e);
        internal void FireDocumentLockModeWillChange(DocumentLockModeWillChangeEventArgs e) => mEDocumentLockModeWillChange?.Invoke(this, e);
        internal void FireDocumentLockModeChangeVetoed(DocumentLockModeChangeVetoedEventArgs e) => mEDocumentLockModeChangeVetoed?.Invoke(this, e);
        internal void FireDocumentLockModeChanged(DocumentLockModeChangedEventArgs e) => mEDocumentLockModeChanged?.Invoke(this, e);
        internal void FireDocumentBecameCurrent(DocumentCollectionEventArgs e) => mEDocumentBecameCurrent?.Invoke(this, e);
        internal void FireDocumentToBeActivated(DocumentCollectionEventArgs e) => mEDocumentToBeActivated?.Invoke(this, e);
        internal void FireDocumentToBeDeactivated(DocumentCollectionEventArgs e) => mEDocumentToBeDeactivated?.Invoke(this, e);
        internal void FireDocumentActivationChanged(DocumentActivationChangedEventArgs e) => mEDocumentActivationChanged?.Invoke(this, e);
        internal void FireDocumentActivated(DocumentCollectionEventArgs e) => mEDocumentActivated?.Invoke(this, e);
    }

    /// <summary>
    /// Event data for a lock-mode change. A handler may veto the change, which then takes no
    /// effect and is reported as vetoed.
    /// </summary>
    public sealed class DocumentLockModeChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Set only by Veto and never cleared, so once any handler vetoes, the flag stays set for
        /// the rest of this object's life.
        /// </summary>
        private bool mbIsVetoed;

        internal DocumentLockModeChangedEventArgs(DocumentLockMode myPreviousMode, DocumentLockMode myCurrentMode, DocumentLockMode currentMode, Document doc, string globalCmdName)
        {
            MyPreviousMode = myPreviousMode;
            MyCurrentMode = myCurrentMode;
            CurrentMode = currentMode;
            Document = doc;
            GlobalCommandName = globalCmdName;
        }

        public DocumentLockMode MyPreviousMode { get; }
        public DocumentLockMode MyCurrentMode { get; }
        public DocumentLockMode CurrentMode { get; }
        public Document Document { get; }
        public string GlobalCommandName { get; }

        /// <summary>
        /// Only records the veto; code in this assembly reads it back through IsVetoed.
        /// </summary>
        public void Veto()
        {
            mbIsVetoed = true;
        }

        internal bool IsVetoed => mbIsVetoed;
    }

    internal unsafe partial class DocumentIterator
    {
        internal unsafe DocumentIterator(ZcApDocumentIterator* iterator) : base((IntPtr)iterator, true)
        {
            // The first MoveNext leaves the native iterator where it starts instead of stepping,
            // so the first document is not skipped.
            mbIsFirst = true;
        }

        public bool MoveNext()
        {
            // Later calls step only while the iterator is not done, so calling MoveNext again
            // after the end never moves past it. Example with two documents: successive calls
            // return true, true, false, false.
            if (mbIsFirst)
                mbIsFirst = false;
            else if (!Module1.zcapDocumentIteratorDone(GetImpObj()))
                Module1.zcapDocumentIteratorStep(GetImpObj());
            return !Module1.zcapDocumentIteratorDone(GetImpObj());
        }

        public object Current
        {
            get
            {
                // Reading Current after MoveNext has returned false throws, rather than asking the
                // native iterator for a document.
                if (Module1.zcapDocumentIteratorDone(GetImpObj()))
                    throw new InvalidOperationException();
                return Document.Create(Module1.zcapDocumentIteratorDocument(GetImpObj()));
            }
        }

        protected override void DeleteUnmanagedObject()
        {
            // Deletes the native iterator that GetEnumerator created for this enumeration.
            Module1.zcapDocumentIteratorDelete(GetImpObj());
        }
    }
}
