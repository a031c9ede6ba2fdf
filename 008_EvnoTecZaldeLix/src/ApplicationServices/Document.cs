using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public partial class DocumentLock
    {
        /// <summary>Gives the document back the lock mode it had before this lock.</summary>
        private unsafe void DeleteUnmanagedObject()
        {
            if (mDocument != null)
            {
                Module1.zcapDocumentUnlock(mDocument.GetImpObj());
                mDocument = null;
            }
        }
    }

    public sealed unsafe partial class Document
    {
        private TransactionManager mTransactionManager;

        internal Document(ZcApDocument* doc) : base((IntPtr)doc, false)
        {
        }

        /// <summary>The drawing's file name (a new drawing's name until it is saved).</summary>
        public string Name => new string(Module1.zcapDocumentFileName(GetImpObj()));

        public Database Database => TryGetDatabase();

        internal Database TryGetDatabase()
        {
            return (Database)RXObject.Create((IntPtr)Module1.zcapDocumentDatabase(GetImpObj()), false);
        }

        public TransactionManager TransactionManager
        {
            get
            {
                if (mTransactionManager == null)
                    mTransactionManager = new TransactionManager(Database.TransactionManager.UnmanagedObject, false);
                return mTransactionManager;
            }
        }

        public bool IsActive => Module1.zcapCurDocument() == GetImpObj();

        public DocumentLock LockDocument()
        {
            return LockDocument(DocumentLockMode.Write, null, null, true);
        }

        /// <summary>
        /// Locks the document in the given mode until the returned lock is disposed. A reactor can
        /// veto the change; the lock is then refused.
        /// </summary>
        public DocumentLock LockDocument(DocumentLockMode lockMode, string globalCommandName, string localCommandName, bool promptIfFails)
        {
            fixed (char* cmd = globalCommandName)
            {
                if (!Module1.zcapDocumentLock(GetImpObj(), (ZcAp.DocLockMode)lockMode, cmd))
                    throw new Runtime.Exception(ErrorStatus.NotApplicable, "The document lock was refused.");
            }
            return new DocumentLock(this);
        }

        internal DocumentLockMode LockMode(bool bIncludeMyLocks)
        {
            return (DocumentLockMode)Module1.zcapDocumentLockMode(GetImpObj());
        }

        /// <summary>Closes the document, saving it first unless it is discarded; nothing happens when a reactor vetoes.</summary>
        internal void CloseInternal(bool discard, string fileName)
        {
            fixed (char* name = fileName)
                Module1.zcapDocumentClose(GetImpObj(), discard, name);
        }

        internal void removeReactorFlag(int flag)
        {
            if (mDocEditorReactor != null && Module1.EditorReactorRemoveFlag(mDocEditorReactor, flag))
            {
                Module1.zcapDocumentEditorReactorDestroy(mDocEditorReactor, this);
                mDocEditorReactor = null;
            }
        }
    }
}
