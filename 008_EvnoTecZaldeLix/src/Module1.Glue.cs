/*
 * Gives host notifications a path into managed events, and walks two native containers in place.
 * Each reactor kind gets one process-wide table of function pointers, built on first use, whose
 * slots point at static thunks in this class. The create functions write that table's address into
 * the reactor block, zero the flag word at 8, set a GC root at 12 or 28 to the managed owner, and
 * then register the block with the host. The thunks read the owner back through that root, or
 * check the flag bits, before raising events. The tree and array helpers read nodes and buffers by
 * raw byte offsets, with pointers stored as four bytes.
 */
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Internal;
using ZaldeLix.Host;

/// <summary>
/// The native reactor classes of the API: each reactor is a block whose first slot points to its
/// table of entry points, which are the Module1 notification thunks. The document editor reactor
/// keeps its flags at 8 and its Document handle at 12, the document-manager reactor its flags at 8
/// and its DocumentCollection handle at 28, the application reactor its flags at 8.
/// </summary>
internal partial class Module1
{
    /// <summary>
    /// Each table pointer stays null until its builder first runs; after that every reactor of that
    /// kind shares the same block, and nothing here frees it.
    /// </summary>
    private static unsafe ZcEditorReactorVtbl* s_docEditorVtbl;
    private static unsafe ZcApDocManagerReactorVtbl* s_docManagerVtbl;
    private static unsafe ZcEditorReactorVtbl* s_applicationVtbl;

    private static unsafe ZcEditorReactorVtbl* DocEditorVtbl()
    {
        // The table is filled and published only on the first call; later calls return the same
        // block.
        if (s_docEditorVtbl == null)
        {
            ZcEditorReactorVtbl* v = (ZcEditorReactorVtbl*)@new((ulong)sizeof(ZcEditorReactorVtbl));
            // The inner cast fixes the thunk's exact reactor-typed signature; the outer one
            // retypes it to the slot's void* first parameter. The host then calls it with the
            // reactor block as that argument.
            v->unknownCommand = (delegate*<void*, char*, void*, void>)(delegate*<MgDocEditorReactorImp*, char*, VoidPtrArray*, void>)&EditorReactorUnknownCommand;
            v->commandWillStart = (delegate*<void*, char*, void>)(delegate*<MgDocEditorReactorImp*, char*, void>)&EditorReactorCommandWillStart;
            v->commandEnded = (delegate*<void*, char*, void>)(delegate*<MgDocEditorReactorImp*, char*, void>)&EditorReactorCommandEnded;
            v->commandCancelled = (delegate*<void*, char*, void>)(delegate*<MgDocEditorReactorImp*, char*, void>)&EditorReactorCommandCancelled;
            v->commandFailed = (delegate*<void*, char*, void>)(delegate*<MgDocEditorReactorImp*, char*, void>)&EditorReactorCommandFailed;
            v->lispWillStart = (delegate*<void*, char*, void>)(delegate*<MgDocEditorReactorImp*, char*, void>)&EditorReactorLispWillStart;
            v->lispEnded = (delegate*<void*, void>)(delegate*<MgDocEditorReactorImp*, void>)&EditorReactorLispEnded;
            v->lispCancelled = (delegate*<void*, void>)(delegate*<MgDocEditorReactorImp*, void>)&EditorReactorLispCancelled;
            v->beginDwgOpen = (delegate*<void*, char*, void>)(delegate*<MgDocEditorReactorImp*, char*, void>)&EditorReactorBeginDwgOpen;
            v->endDwgOpen = (delegate*<void*, char*, ZcDbDatabase*, void>)(delegate*<MgDocEditorReactorImp*, char*, ZcDbDatabase*, void>)&EditorReactorEndDwgOpen;
            v->beginClose = (delegate*<void*, ZcDbDatabase*, void>)(delegate*<MgDocEditorReactorImp*, ZcDbDatabase*, void>)&EditorReactorBeginClose;
            v->docCloseAborted = (delegate*<void*, ZcDbDatabase*, void>)(delegate*<MgDocEditorReactorImp*, ZcDbDatabase*, void>)&EditorReactorDocCloseAborted;
            v->docCloseWillStart = (delegate*<void*, ZcDbDatabase*, void>)(delegate*<MgDocEditorReactorImp*, ZcDbDatabase*, void>)&EditorReactorDocCloseWillStart;
            v->pickfirstModified = (delegate*<void*, void>)(delegate*<MgDocEditorReactorImp*, void>)&EditorReactorPickfirstModified;
            v->viewChanged = (delegate*<void*, void>)(delegate*<MgDocEditorReactorImp*, void>)&EditorReactorViewChanged;
            s_docEditorVtbl = v;
        }
        return s_docEditorVtbl;
    }

    internal static unsafe void EditorReactorDocCloseWillStart(MgDocEditorReactorImp* reactor, ZcDbDatabase* pDwg)
    {
        // Gets the Document back from the root at 12, which the create function filled.
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireCloseWillStart(EventArgs.Empty);
    }

    /// <summary>Constructs a document's editor reactor in place and registers it with the document.</summary>
    internal static unsafe MgDocEditorReactorImp* zcapDocumentEditorReactorCreateP(MgDocEditorReactorImp* reactor, Document doc)
    {
        *(ZcEditorReactorVtbl**)reactor = DocEditorVtbl();
        *(int*)((byte*)reactor + 8) = 0;
        // The root must be initialized before it is assigned; the destroy function frees the same
        // offset.
        DocumentGcRootInit((DocumentGcRoot*)((byte*)reactor + 12));
        DocumentGcRootAssign((DocumentGcRoot*)((byte*)reactor + 12), doc);
        // Registration comes after the table, flags and root are written, so the host can reach
        // the block only once it is fully set up.
        zcapDocumentAddReactor(doc.GetImpObj(), reactor);
        return reactor;
    }

    /// <summary>Unregisters a document's editor reactor and frees it.</summary>
    internal static unsafe void zcapDocumentEditorReactorDestroy(MgDocEditorReactorImp* reactor, Document doc)
    {
        // Unregistering before the root is freed keeps any later notification from reaching a
        // thunk that would read a freed root.
        zcapDocumentRemoveReactor(doc.GetImpObj(), reactor);
        DocumentGcRootFree((DocumentGcRoot*)((byte*)reactor + 12));
        delete(reactor);
    }

    private static unsafe ZcApDocManagerReactorVtbl* DocManagerVtbl()
    {
        if (s_docManagerVtbl == null)
        {
            // Same lazy pattern as the editor table, with the document-manager slots.
            ZcApDocManagerReactorVtbl* v = (ZcApDocManagerReactorVtbl*)@new((ulong)sizeof(ZcApDocManagerReactorVtbl));
            v->documentCreateStarted = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentCreateStarted;
            v->documentCreated = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentCreated;
            v->documentToBeDestroyed = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentToBeDestroyed;
            v->documentDestroyed = (delegate*<void*, char*, void>)(delegate*<MgDocMangerReactorImp*, char*, void>)&DocManagerReactorDocumentDestroyed;
            v->documentCreateCanceled = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentCreateCanceled;
            v->documentLockModeWillChange = (delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)&DocManagerReactorDocumentLockModeWillChange;
            v->documentLockModeChangeVetoed = (delegate*<void*, ZcApDocument*, char*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, char*, void>)&DocManagerReactorDocumentLockModeChangeVetoed;
            v->documentLockModeChanged = (delegate*<void*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, ZcAp.DocLockMode, ZcAp.DocLockMode, ZcAp.DocLockMode, char*, void>)&DocManagerReactorDocumentLockModeChanged;
            v->documentBecameCurrent = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentBecameCurrent;
            v->documentToBeActivated = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentToBeActivated;
            v->documentToBeDeactivated = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentToBeDeactivated;
            v->documentActivationChanged = (delegate*<void*, bool, void>)(delegate*<MgDocMangerReactorImp*, bool, void>)&DocManagerReactorDocumentActivationChanged;
            v->documentActivated = (delegate*<void*, ZcApDocument*, void>)(delegate*<MgDocMangerReactorImp*, ZcApDocument*, void>)&DocManagerReactorDocumentActivated;
            s_docManagerVtbl = v;
        }
        return s_docManagerVtbl;
    }

    /// <summary>Constructs the document-manager reactor in place and registers it with the host.</summary>
    internal static unsafe MgDocMangerReactorImp* DocManagerReactorCreate(MgDocMangerReactorImp* reactor, DocumentCollection collection)
    {
        *(ZcApDocManagerReactorVtbl**)reactor = DocManagerVtbl();
        *(int*)((byte*)reactor + 8) = 0;
        // This reactor keeps its owner's root at 28, not 12.
        DocumentCollectionGcRootInit((DocumentCollectionGcRoot*)((byte*)reactor + 28));
        DocumentCollectionGcRootAssign((DocumentCollectionGcRoot*)((byte*)reactor + 28), collection);
        zcapDocManagerAddReactor(reactor);
        return reactor;
    }

    /// <summary>
    /// A destroyed document's wrapper leaves the collection, so a new document at the same address
    /// gets a wrapper of its own.
    /// </summary>
    internal static unsafe void DocManagerReactorRemoveDocument(MgDocMangerReactorImp* reactor, ZcApDocument* pDoc)
    {
        // When the root yields null, nothing is removed.
        DocumentCollectionGcRootDeref((DocumentCollectionGcRoot*)((byte*)reactor + 28))?.RemoveDocument(pDoc);
    }

    private static unsafe ZcEditorReactorVtbl* ApplicationVtbl()
    {
        if (s_applicationVtbl == null)
        {
            ZcEditorReactorVtbl* v = (ZcEditorReactorVtbl*)@new((ulong)sizeof(ZcEditorReactorVtbl));
            v->sysVarWillChange = (delegate*<void*, char*, void>)(delegate*<CApplicationReactorImpl*, char*, void>)&ApplicationReactorSysVarWillChange;
            v->sysVarChanged = (delegate*<void*, char*, bool, void>)(delegate*<CApplicationReactorImpl*, char*, bool, void>)&ApplicationReactorSysVarChanged;
            v->beginQuit = (delegate*<void*, void>)(delegate*<CApplicationReactorImpl*, void>)&ApplicationReactorBeginQuit;
            v->quitWillStart = (delegate*<void*, void>)(delegate*<CApplicationReactorImpl*, void>)&ApplicationReactorQuitWillStart;
            v->quitAborted = (delegate*<void*, void>)(delegate*<CApplicationReactorImpl*, void>)&ApplicationReactorQuitAborted;
            s_applicationVtbl = v;
        }
        return s_applicationVtbl;
    }

    /// <summary>
    /// Only builds the block. The host learns of it when AddApplicationReactor sets its first bit.
    /// </summary>
    internal static unsafe CApplicationReactorImpl* ConstructApplicationReactor(CApplicationReactorImpl* reactor)
    {
        *(ZcEditorReactorVtbl**)reactor = ApplicationVtbl();
        *(int*)((byte*)reactor + 8) = 0;
        return reactor;
    }

    /// <summary>Sets an event bit; the reactor joins the host's editor reactors with its first bit.</summary>
    internal static unsafe void AddApplicationReactor(CApplicationReactorImpl* reactor, int flag)
    {
        // Example: flags 0 and flag 1 registers the reactor, leaving 1; then flag 4 just makes 5
        // with no second registration.
        int* flags = (int*)((byte*)reactor + 8);
        if (*flags == 0)
            zcedEditorAddReactor(reactor);
        *flags |= flag;
    }

    /// <summary>Clears an event bit; the reactor leaves the host with its last bit.</summary>
    internal static unsafe void RemoveApplicationReactor(CApplicationReactorImpl* reactor, int flag)
    {
        // Continuing the example: removing 1 from 5 leaves 4 and the reactor stays; removing 4
        // leaves 0 and unregisters it.
        int* flags = (int*)((byte*)reactor + 8);
        *flags &= ~flag;
        if (*flags == 0)
            zcedEditorRemoveReactor(reactor);
    }

    /// <summary>
    /// True only when every bit of flag is set. The thunks test single bits: 1 changed, 2 changing,
    /// 4 begin quit, 8 quit will start, 0x10 quit aborted.
    /// </summary>
    private static unsafe bool ApplicationFlag(CApplicationReactorImpl* reactor, int flag) => (*(int*)((byte*)reactor + 8) & flag) == flag;

    /// <summary>
    /// The bool arrives as a single byte; new string copies the name up to its terminating NUL.
    /// </summary>
    internal static unsafe void ApplicationReactorSysVarChanged(CApplicationReactorImpl* reactor, char* varName, [MarshalAs(UnmanagedType.U1)] bool success)
    {
        if (ApplicationFlag(reactor, 1))
            Application.FireSystemVariableChanged(new SystemVariableChangedEventArgs(success, new string(varName)));
    }

    internal static unsafe void ApplicationReactorSysVarWillChange(CApplicationReactorImpl* reactor, char* varName)
    {
        if (ApplicationFlag(reactor, 2))
            Application.FireSystemVariableChanging(new SystemVariableChangingEventArgs(new string(varName)));
    }

    internal static unsafe void ApplicationReactorBeginQuit(CApplicationReactorImpl* reactor)
    {
        if (ApplicationFlag(reactor, 4))
            Application.FireBeginQuit(EventArgs.Empty);
    }

    internal static unsafe void ApplicationReactorQuitWillStart(CApplicationReactorImpl* reactor)
    {
        if (ApplicationFlag(reactor, 8))
            Application.FireQuitWillStart(EventArgs.Empty);
    }

    internal static unsafe void ApplicationReactorQuitAborted(CApplicationReactorImpl* reactor)
    {
        if (ApplicationFlag(reactor, 0x10))
            Application.FireQuitAborted(EventArgs.Empty);
    }

    // ---- the std::map of documents (node: left 0, parent 4, right 8, value 12, is-nil byte 21;
    // the tree keeps its head node at 4) and the ZcArray of object ids (buffer 0, physical
    // length 4, logical length 8, grow length 12), in the layouts of their sibling helpers ----

    private static unsafe byte* NodeLeft(byte* node) => *(byte**)node;
    /// <summary>
    /// The head's parent slot holds the root, so walks start from NodeParent(head).
    /// </summary>
    private static unsafe byte* NodeParent(byte* node) => *(byte**)(node + 4);
    private static unsafe byte* NodeRight(byte* node) => *(byte**)(node + 8);
    /// <summary>
    /// Both the head and the empty leaves carry the nil byte, which ends every descent.
    /// </summary>
    private static unsafe bool NodeIsNil(byte* node) => node[21] != 0;

    /// <summary>The first node whose key is not less than the key; the head when there is none.</summary>
    internal static unsafe std.DocumentTreeNodes._Node* DocumentTreeLowerBoundNode(std.DocumentTree* tree, ZcApDocument** _Keyval)
    {
        // Keys are document pointers compared by address.
        byte* head = *(byte**)((byte*)tree + 4);
        byte* where = head;
        for (byte* node = NodeParent(head); !NodeIsNil(node);)
        {
            // A smaller key sends the walk right. Otherwise the node is the best candidate so far
            // and the walk goes left to look for a smaller one. Example: keys 10, 20, 30 with root
            // 20 and key 25 go 20 right to 30, record 30, then hit nil: result 30. Key 40 never
            // records and returns the head.
            if (*(ZcApDocument**)(node + 12) < *_Keyval)
                node = NodeRight(node);
            else
            {
                where = node;
                node = NodeLeft(node);
            }
        }
        // Returning the head signals that no key qualifies, like end().
        return (std.DocumentTreeNodes._Node*)where;
    }

    /// <summary>The range of nodes whose key equals the key: its first node at 0, the node after it at 4.</summary>
    internal static unsafe void DocumentTreeEqualRangeCore(std.DocumentTree* tree, std.DocumentIteratorRange* result, ZcApDocument** _Keyval)
    {
        // This loop finds the upper bound: the first node whose key is strictly greater.
        byte* head = *(byte**)((byte*)tree + 4);
        byte* upper = head;
        for (byte* node = NodeParent(head); !NodeIsNil(node);)
        {
            // Example: keys 10, 20, 30 and key 20. The root 20 is not greater, so go right. 30 is
            // greater, so upper becomes 30. The range is then 20 up to 30, one node. Key 25 gives
            // 30 for both ends, an empty range.
            if (*_Keyval < *(ZcApDocument**)(node + 12))
            {
                upper = node;
                node = NodeLeft(node);
            }
            else
                node = NodeRight(node);
        }
        *(void**)result = DocumentTreeLowerBoundNode(tree, _Keyval);
        *(void**)((byte*)result + 4) = upper;
    }

    /// <summary>Frees every node with its pair's GC handle, then the head.</summary>
    internal static unsafe void DestroyDocumentTree(std.DocumentTree* tree)
    {
        // A null head means the tree was already destroyed; nulling it below makes a second call
        // return here.
        byte* head = *(byte**)((byte*)tree + 4);
        if (head == null)
            return;
        // Only the nodes under the root are freed recursively; the head is freed separately after
        // them.
        DestroyDocumentNodes(NodeParent(head));
        delete(head);
        *(void**)((byte*)tree + 4) = null;
    }

    private static unsafe void DestroyDocumentNodes(byte* node)
    {
        while (node != null && !NodeIsNil(node))
        {
            // Recursion handles the right subtree and the loop handles the left. The left link is
            // read before delete because the node is gone afterwards.
            DestroyDocumentNodes(NodeRight(node));
            byte* left = NodeLeft(node);
            // The pair sits at the node's value offset, 12.
            DestroyDocumentPair((std.DocumentPair*)(node + 12));
            delete(node);
            node = left;
        }
    }

    /// <summary>Inserts an object id at an index, growing the buffer by the grow length when it is full.</summary>
    internal static unsafe void InsertObjectIdAt(ObjectIdArray* array, int index, ZcDbObjectId* value)
    {
        byte* a = (byte*)array;
        // The length at 8 is the count in use and the physical length at 4 is the capacity.
        int length = *(int*)(a + 8), physical = *(int*)(a + 4);
        if (length >= physical)
        {
            // A grow length of zero or below still grows by one slot.
            int grow = Math.Max(*(int*)(a + 12), 1);
            // Example: length 3, physical 3, grow 8 gives capacity 11, and 12 bytes of old items
            // are copied over.
            int newPhysical = length + grow;
            int* buffer = (int*)@new((ulong)newPhysical * 4);
            // The buffer address is held as a four-byte int at offset 0.
            int* old = (int*)*(int*)a;
            if (old != null)
            {
                // memmove copies only the items in use; the old buffer is freed once they are
                // copied.
                memmove(buffer, old, (uint)length * 4);
                delete(old);
            }
            *(int*)a = (int)buffer;
            *(int*)(a + 4) = newPhysical;
        }
        // Re-read after growth, since the buffer may have moved.
        int* items = (int*)*(int*)a;
        // The tail moves up one slot to open index. Example: length 4, index 1 moves 3 items from
        // slot 1 to slot 2. Inserting at index equal to length appends with no move.
        if (index < length)
            memmove(items + index + 1, items + index, (uint)(length - index) * 4);
        // Only the id's first four bytes are stored, one int per slot.
        items[index] = *(int*)value;
        *(int*)(a + 8) = length + 1;
    }

    /// <summary>The DMM attribute is the host's: copying it copies its handle, destroying it releases nothing here.</summary>
    internal static unsafe void XmlAttributeCopyConstruct(ZcDMMXMLAttribute* _Pdest, ZcDMMXMLAttribute* _Src)
    {
        *_Pdest = *_Src;
    }

    internal static unsafe void XmlAttributeDestruct(ZcDMMXMLAttribute* _Ptr)
    {
    }
}
