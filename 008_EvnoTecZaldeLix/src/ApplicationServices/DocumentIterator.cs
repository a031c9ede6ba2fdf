using System; 
using System.Collections.Generic; 
using System.Runtime.InteropServices; 
using EvnoTec.ZaldeLix.EditorInput; 
using EvnoTec.ZaldeLix.Runtime; 
using System.Collections; 

namespace EvnoTec.ZaldeLix.ApplicationServices 
{
    [Wrapper("AcApDocumentIterator")]
    internal partial class DocumentIterator : DisposableWrapper, IEnumerator 
    {
        private Boolean mbIsFirst;

        /// <summary>
        /// Reinterprets the base wrapper's native pointer as the native iterator.
        /// </summary>
        internal unsafe ZcApDocumentIterator* GetImpObj() {
            return (ZcApDocumentIterator*)this.UnmanagedObject.ToPointer();
        }

        /// <summary>
        /// Always throws NotSupportedException. To iterate again, callers need a new iterator.
        /// </summary>
        public virtual void Reset() {
            throw new NotSupportedException();
        }
    }

    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.DocumentCollection.DocumentCreated
    //     and EvnoTec.ZaldeLix.ApplicationServices.DocumentCollection.DocumentToBeActivated events.
    public sealed class DocumentCollectionEventArgs : EventArgs {
        /// <summary>
        /// Set once in the constructor, so the event data never switches documents.
        /// </summary>
        private Document mDoc;

        internal DocumentCollectionEventArgs(Document doc) {
            mDoc = doc;
        }
        //
        // Summary:
        //     Gets the EvnoTec.ZaldeLix.ApplicationServices.Document associated with the event.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.Document.
        public Document Document {
            get {
                return mDoc;
            }
        }
    }

    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.DocumentCollection.DocumentDestroyed
    //     event.
    public sealed class DocumentDestroyedEventArgs : EventArgs {
        /// <summary>
        /// Only the name is stored, so this data holds no reference to the destroyed document.
        /// </summary>
        private String mDocName;

        internal DocumentDestroyedEventArgs(String docName) {
            mDocName = docName;
        }
        //
        // Summary:
        //     Gets the path to the drawing file destroyed.
        //
        // Returns:
        //     Returns System.String containing the path to the drawing file destroyed.
        public String FileName {
            get {
                return mDocName;
            }
        }
    }

    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentLockModeWillChange
    //     events.
    public sealed class DocumentLockModeWillChangeEventArgs : EventArgs {
        private DocumentLockMode mCurLockMode;
        private Document mDoc;
        private String mGlobalCmdName;
        private DocumentLockMode mMyCurLockMode;
        private DocumentLockMode mMyNewLockMode;

        /// <summary>
        /// The argument order differs from the property order. The first two are this application's
        /// current and requested modes, and the third is the document's current mode. All three
        /// share one type, so swapping them compiles and silently mixes up CurrentMode and
        /// MyCurrentMode.
        /// </summary>
        internal DocumentLockModeWillChangeEventArgs(DocumentLockMode myCurLockMode, DocumentLockMode myNewLockMode, DocumentLockMode curLockMode, Document doc, String globalCmdName) {
            mMyCurLockMode = myCurLockMode;
            mMyNewLockMode = myNewLockMode;
            mCurLockMode = curLockMode;
            mDoc = doc;
            mGlobalCmdName = globalCmdName;
        }
        //
        // Summary:
        //     Gets the current lock mode.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.DocumentLockMode containing the current
        //     lock mode.
        public DocumentLockMode CurrentMode {
            get {
                return mCurLockMode;
            }
        }
        //
        // Summary:
        //     Gets the document associated with the event.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.Document associated with the event.
        public Document Document {
            get {
                return mDoc;
            }
        }
        //
        // Summary:
        //     Gets the name of the command triggering the event.
        //
        // Returns:
        //     Returns System.String containing the global name of the command triggering the
        //     EvnoTec.ZaldeLix.ApplicationServices.Document event.
        public String GlobalCommandName {
            get {
                return mGlobalCmdName;
            }
        }
        //
        // Summary:
        //     Gets the lock mode requested by my application.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.DocumentLockMode containing the requested
        //     lock mode.
        public DocumentLockMode MyCurrentMode {
            get {
                return mMyCurLockMode;
            }
        }
        //
        // Summary:
        //     Gets the requested lock mode.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.DocumentLockMode containing the requested
        //     lock mode.
        public DocumentLockMode MyNewMode {
            get {
                return mMyNewLockMode;
            }
        }
    }
    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.Document.DocumentLockModeChangeVetoed
    //     event.
    public sealed class DocumentLockModeChangeVetoedEventArgs : EventArgs {
        private Document mDoc;
        private String mGlobalCmdName;

        /// <summary>
        /// Takes the command name before the document, unlike DocumentLockModeWillChangeEventArgs,
        /// which takes the document first.
        /// </summary>
        internal DocumentLockModeChangeVetoedEventArgs(String globalCmdName, Document doc) {
            mGlobalCmdName = globalCmdName;
            mDoc = doc;
        }
        //
        // Summary:
        //     Gets the document associated with the event.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.Document associated with the event.
        public Document Document {
            get {
                return mDoc;
            }
        }
        //
        // Summary:
        //     Gets the name of the command triggering the event.
        //
        // Returns:
        //     Returns System.String containing the global name of the command triggering the
        //     event.
        public String GlobalCommandName {
            get {
                return mGlobalCmdName;
            }
        }
    }
    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.Document.ActivationChanged
    //     events.
    public sealed class DocumentActivationChangedEventArgs : EventArgs {
        private Boolean mbNewVal;

        /// <summary>
        /// MarshalAs U1 marshals the flag as a one-byte boolean for native callers, instead of the
        /// default four-byte BOOL.
        /// </summary>
        internal DocumentActivationChangedEventArgs([MarshalAs(UnmanagedType.U1)] Boolean bNewVal) {
            mbNewVal = bNewVal;
        }
        //
        // Summary:
        //     Gets the activation state of the document.
        //
        // Returns:
        //     Returns the activation state of type Boolean.
        public Boolean NewValue {
            // Returned as a one-byte boolean, matching the constructor parameter.
            [return: MarshalAs(UnmanagedType.U1)]
            get {
                return mbNewVal;
            }
        }
    }
}
