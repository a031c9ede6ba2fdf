using ATL;
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using std;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.DatabaseServices;

internal partial class Module1
{
    /// <summary>
    /// HRESULT that AssignComVariant both stores in the VARIANT and throws when SysAllocString
    /// returns null for a non-null source string.
    /// </summary>
    private const int E_OUTOFMEMORY = unchecked((int)0x8007000E);

    /// <summary>
    /// Copies nCount 12-byte string records from pSource into pDest, giving each destination record
    /// its own buffer. Any buffer the destination already holds is freed first. The source length
    /// is then copied and, when it is non-zero, a fresh buffer of length plus one chars is
    /// allocated and filled. A zero-length source leaves the destination with a null buffer and
    /// length 0.
    /// </summary>
    internal static unsafe void CopyWideStrings(ZcDMMWideString* pDest, uint nCopyLen, ZcDMMWideString* pSource, uint nCount, [MarshalAs(UnmanagedType.U1)] bool bMove, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        byte* dest = (byte*)pDest;
        byte* source = (byte*)pSource;
        while (nCount != 0u)
        {
            nCount--;
            // Each record keeps its char pointer at offset 4 and its length at offset 8. The
            // length counts chars without the terminator.
            char** destBuffer = (char**)(dest + 4);
            uint* destLength = (uint*)(dest + 8);
            if (*destBuffer != null)
            {
                FreeMemory((void*)*destBuffer);
                *destBuffer = null;
                *destLength = 0u;
            }
            // The length is written before the buffer, so the destination's length already matches
            // the source while its buffer is still null.
            uint sourceLength = *(uint*)(source + 8);
            *destLength = sourceLength;
            char* sourceBuffer = *(char**)(source + 4);
            if (sourceLength > 0u)
            {
                // Adds one char for the terminator, then doubles for two-byte chars, so length 5
                // gives 6 chars and 12 bytes. Counts above 2147483647 would overflow the shift, so
                // they saturate to uint.MaxValue instead.
                uint charCount = sourceLength + 1u;
                uint byteCount = charCount <= 2147483647u ? charCount << 1 : uint.MaxValue;
                void* buffer = AllocateMemory(byteCount);
                *destBuffer = (char*)buffer;
                // Copies length*2 + 2 bytes, so the source terminator comes along. For length 5
                // that is 12 bytes, exactly the size allocated.
                memmove(buffer, (void*)sourceBuffer, sourceLength * 2u + 2u);
            }
            // Both cursors step by the 12-byte record size so the next pair of records lines up.
            dest += 12;
            source += 12;
        }
    }

    /// <summary>
    /// Copy-constructs _Src into the storage at _Pdest when that pointer is non-null. If the copy
    /// throws, the finally block deletes _Pdest before the exception propagates. A null _Pdest
    /// builds nothing and counts as success.
    /// </summary>
    internal static unsafe void ConstructXmlAttributeWithAllocator(std.XmlAttributeAllocator* _Alval, ZcDMMXMLAttribute* _Pdest, ZcDMMXMLAttribute* _Src)
    {
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                XmlAttributeCopyConstruct(_Pdest, _Src);
            }
            // Set only after the copy returns, so the finally block can tell a throw from normal
            // completion.
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete(_Pdest, _Pdest);
            }
        }
    }

    internal static unsafe void DestroyXmlAttribute(ZcDMMXMLAttribute* _Ptr)
    {
        XmlAttributeDestruct(_Ptr);
    }

    /// <summary>
    /// Always runs the destructor, but frees the memory only when bit 0 of flags is set. With flags
    /// 1 the object is destructed and deleted; with flags 0 it is only destructed. The same pointer
    /// is returned either way.
    /// </summary>
    internal static unsafe void* XmlAttributeDeletingDestruct(ZcDMMXMLAttribute* attribute, uint flags)
    {
        XmlAttributeDestruct(attribute);
        if ((flags & 1u) != 0u)
        {
            delete(attribute);
        }
        return attribute;
    }

    internal static unsafe ZcDMMXMLAttribute* XmlAttributeAddressOf(ZcDMMXMLAttribute* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Follows the same steps as ConstructXmlAttributeWithAllocator, applied to _Ptr and _Val,
    /// including deleting _Ptr if the copy throws.
    /// </summary>
    internal static unsafe void ConstructXmlAttribute(std.XmlAttributeAllocator* allocator, ZcDMMXMLAttribute* _Ptr, ZcDMMXMLAttribute* _Val)
    {
        bool constructed = false;
        try
        {
            if (_Ptr != null)
            {
                XmlAttributeCopyConstruct(_Ptr, _Val);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete(_Ptr, _Ptr);
            }
        }
    }

    /// <summary>
    /// Hands CleanupA to _atexit_m so it runs at process exit; calling this twice registers it
    /// twice.
    /// </summary>
    internal static unsafe void RegisterCleanupA()
    {
        _atexit_m((delegate*<void>)(&CleanupA));
    }

    /// <summary>
    /// Releases the GCHandle kept at offset 4 of the converter, then nulls that slot.
    /// </summary>
    internal static unsafe void DestroyStringToWchar(StringToWchar* converter)
    {
        void** handleSlot = (void**)((byte*)converter + 4);
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*handleSlot));
        handle.Free();
        *handleSlot = null;
    }

    /// <summary>
    /// The converted wide-char buffer pointer sits at offset 0 of the converter.
    /// </summary>
    internal static unsafe char* StringToWcharBuffer(StringToWchar* converter)
    {
        return *(char**)converter;
    }

    /// <summary>
    /// Each InitBase helper stores a fixed multiple of its base value. The product is computed
    /// once, so it must run after the base is set, and a later change to the base does not update
    /// the cached value.
    /// </summary>
    internal static void InitBaseA1Times3()
    {
        s_baseA1Times3 = s_baseA1 * 3d;
    }

    internal static void InitBaseB1Times3()
    {
        s_baseB1Times3 = s_baseB1 * 3d;
    }

    internal static void InitBaseB1Times5()
    {
        s_baseB1Times5 = s_baseB1 * 5d;
    }

    internal static void InitBaseB1Times7()
    {
        s_baseB1Times7 = s_baseB1 * 7d;
    }

    /// <summary>
    /// Inserts at the current length read from offset 8, then re-reads the length and returns it
    /// minus one. That is the new element's index when the insert grew the length by one; for
    /// example, length 3 inserts at 3, becomes 4, and 3 is returned.
    /// </summary>
    internal static unsafe int AppendObjectId(ObjectIdArray* array, ZcDbObjectId* value)
    {
        int* length = (int*)((byte*)array + 8);
        InsertObjectIdAt(array, *length, value);
        return *length - 1;
    }

    /// <summary>
    /// Nulls the interface slot so the smart pointer starts empty; no AddRef or Release takes
    /// place. ComPtrB through ComPtrF and the Zcad pointer Init helpers follow the same pattern.
    /// </summary>
    internal static unsafe ATL.ComPtrA* ComPtrAInit(ATL.ComPtrA* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    /// <summary>
    /// The HRESULT from VariantClear is discarded here, unlike ClearComVariantOrThrow.
    /// </summary>
    internal static unsafe void DestroyComVariant(ATL.CComVariant* variant)
    {
        VariantClear((tagVARIANT*)variant);
    }

    /// <summary>
    /// The type tag is set to VT_EMPTY first because AssignComVariant begins by calling
    /// VariantClear, which must not act on leftover bytes.
    /// </summary>
    internal static unsafe ATL.CComVariant* InitComVariant(ATL.CComVariant* variant, char* lpszSrc)
    {
        *(short*)variant = (short)VarEnum.VT_EMPTY;
        AssignComVariant(variant, lpszSrc);
        return variant;
    }

    /// <summary>
    /// Builds a VT_BOOL in place with -1 for true and 0 for false at offset 8, the VARIANT_BOOL
    /// convention, without clearing any prior content.
    /// </summary>
    internal static unsafe ATL.CComVariant* InitComVariant(ATL.CComVariant* variant, [MarshalAs(UnmanagedType.U1)] bool bSrc)
    {
        *(short*)variant = (short)VarEnum.VT_BOOL;
        *(short*)((byte*)variant + 8) = bSrc ? (short)-1 : (short)0;
        return variant;
    }

    /// <summary>
    /// Clears the current content, throwing if the clear fails, then stores a new BSTR copied from
    /// lpszSrc at offset 8. A null lpszSrc gives a null BSTR with no error. Only a null result from
    /// a non-null source is treated as out of memory, and the variant is then turned into VT_ERROR
    /// holding E_OUTOFMEMORY before the throw, so it never carries a VT_BSTR tag with a null
    /// pointer from a failed allocation.
    /// </summary>
    internal static unsafe ATL.CComVariant* AssignComVariant(ATL.CComVariant* variant, char* lpszSrc)
    {
        int hr = VariantClear((tagVARIANT*)variant);
        if (hr < 0)
        {
            ThrowHResult(hr);
        }
        *(short*)variant = (short)VarEnum.VT_BSTR;
        char* bstr = SysAllocString(lpszSrc);
        *(char**)((byte*)variant + 8) = bstr;
        if (bstr == null && lpszSrc != null)
        {
            *(short*)variant = (short)VarEnum.VT_ERROR;
            *(int*)((byte*)variant + 8) = E_OUTOFMEMORY;
            ThrowHResult(E_OUTOFMEMORY);
        }
        return variant;
    }

    /// <summary>
    /// Returns the raw HRESULT so callers can decide for themselves; negative values mean failure.
    /// </summary>
    internal static unsafe int ClearComVariant(ATL.CComVariant* variant)
    {
        return VariantClear((tagVARIANT*)variant);
    }

    internal static unsafe void ClearComVariantOrThrow(ATL.CComVariant* variant)
    {
        int hr = VariantClear((tagVARIANT*)variant);
        if (hr < 0)
        {
            ThrowHResult(hr);
        }
    }

    internal static unsafe void RegisterCleanupB()
    {
        _atexit_m((delegate*<void>)(&CleanupB));
    }

    /// <summary>
    /// Same caching pattern as InitBaseA1Times3, applied to the second base set.
    /// </summary>
    internal static void InitBaseA2Times3()
    {
        s_baseA2Times3 = s_baseA2 * 3d;
    }

    internal static void InitBaseB2Times3()
    {
        s_baseB2Times3 = s_baseB2 * 3d;
    }

    internal static void InitBaseB2Times5()
    {
        s_baseB2Times5 = s_baseB2 * 5d;
    }

    internal static void InitBaseB2Times7()
    {
        s_baseB2Times7 = s_baseB2 * 7d;
    }

    /// <summary>
    /// Turns on the given bits in the flag word at offset 8, leaving bits that are already set
    /// untouched.
    /// </summary>
    internal static unsafe void EditorReactorAddFlag(MgDocEditorReactorImp* reactor, int flag)
    {
        int* flags = (int*)((byte*)reactor + 8);
        *flags = *flags | flag;
    }

    /// <summary>
    /// Clears the given bits and reports whether the word is now zero. With flags 6, removing 2
    /// leaves 4 and returns false; removing 4 after that returns true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool EditorReactorRemoveFlag(MgDocEditorReactorImp* reactor, int flag)
    {
        int* flags = (int*)((byte*)reactor + 8);
        *flags = *flags & ~flag;
        return *flags == 0;
    }

    /// <summary>
    /// Each editor callback converts its native arguments into event args and raises the event on
    /// the Document held in the GCHandle slot at offset 12. new string(char*) copies up to the
    /// terminator and yields an empty string for a null pointer. No flag or null-target check
    /// guards these calls, so the slot must already hold a Document.
    /// </summary>
    internal static unsafe void EditorReactorUnknownCommand(MgDocEditorReactorImp* reactor, char* cmdStr, VoidPtrArray* al)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireUnknownCommand(new UnknownCommandEventArgs(new string(cmdStr)));
    }

    internal static unsafe void EditorReactorCommandWillStart(MgDocEditorReactorImp* reactor, char* cmdStr)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireCommandWillStart(new CommandEventArgs(new string(cmdStr)));
    }

    internal static unsafe void EditorReactorCommandEnded(MgDocEditorReactorImp* reactor, char* cmdStr)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireCommandEnded(new CommandEventArgs(new string(cmdStr)));
    }

    internal static unsafe void EditorReactorCommandCancelled(MgDocEditorReactorImp* reactor, char* cmdStr)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireCommandCancelled(new CommandEventArgs(new string(cmdStr)));
    }

    internal static unsafe void EditorReactorCommandFailed(MgDocEditorReactorImp* reactor, char* cmdStr)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireCommandFailed(new CommandEventArgs(new string(cmdStr)));
    }

    internal static unsafe void EditorReactorLispWillStart(MgDocEditorReactorImp* reactor, char* firstLine)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireLispWillStart(new LispWillStartEventArgs(new string(firstLine)));
    }

    internal static unsafe void EditorReactorLispEnded(MgDocEditorReactorImp* reactor)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireLispEnded(EventArgs.Empty);
    }

    internal static unsafe void EditorReactorLispCancelled(MgDocEditorReactorImp* reactor)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireLispCancelled(EventArgs.Empty);
    }

    /// <summary>
    /// The Document is read once and passed both into the event args and as the object raising the
    /// event.
    /// </summary>
    internal static unsafe void EditorReactorBeginDwgOpen(MgDocEditorReactorImp* reactor, char* filename)
    {
        Document document = DocumentGcRootToDocument((DocumentGcRoot*)((byte*)reactor + 12));
        DrawingOpenEventArgs e = new DrawingOpenEventArgs(document, new string(filename));
        document.FireBeginDwgOpen(e);
    }

    internal static unsafe void EditorReactorEndDwgOpen(MgDocEditorReactorImp* reactor, char* filename, ZcDbDatabase* pDb)
    {
        Document document = DocumentGcRootToDocument((DocumentGcRoot*)((byte*)reactor + 12));
        DrawingOpenEventArgs e = new DrawingOpenEventArgs(document, new string(filename));
        document.FireEndDwgOpen(e);
    }

    /// <summary>
    /// Handlers can veto the close by setting IsVetoed on the shared args. In that case the native
    /// veto is called with the same reactor pointer cast to ZcEditorReactor*.
    /// </summary>
    internal static unsafe void EditorReactorBeginClose(MgDocEditorReactorImp* reactor, ZcDbDatabase* pDwg)
    {
        DocumentBeginCloseEventArgs e = new DocumentBeginCloseEventArgs();
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireBeginDocumentClose(e);
        if (e.IsVetoed)
        {
            EditorReactorVeto((ZcEditorReactor*)reactor);
        }
    }

    internal static unsafe void EditorReactorDocCloseAborted(MgDocEditorReactorImp* reactor, ZcDbDatabase* pDwg)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireCloseAborted(EventArgs.Empty);
    }

    internal static unsafe void EditorReactorPickfirstModified(MgDocEditorReactorImp* reactor)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireImpliedSelectionChanged(EventArgs.Empty);
    }

    internal static unsafe void EditorReactorViewChanged(MgDocEditorReactorImp* reactor)
    {
        DocumentGcRootDeref((DocumentGcRoot*)((byte*)reactor + 12)).FireViewChanged(EventArgs.Empty);
    }

    internal static unsafe ATL.DispatchPtr* DispatchPtrInit(ATL.DispatchPtr* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    /// <summary>
    /// Returns the stored interface pointer as is, with no reference count change.
    /// </summary>
    internal static unsafe IDispatch* DispatchPtrGet(ATL.DispatchPtr* pointer)
    {
        return *(IDispatch**)pointer;
    }

    /// <summary>
    /// Returns the slot's address so a call can write an interface pointer into it as an
    /// out-parameter.
    /// </summary>
    internal static unsafe IDispatch** DispatchPtrAddress(ATL.DispatchPtr* pointer)
    {
        return (IDispatch**)pointer;
    }

    internal static unsafe IUnknown* UnknownPtrGet(ATL.UnknownPtr* pointer)
    {
        return *(IUnknown**)pointer;
    }

    /// <summary>
    /// Allocates a normal GCHandle with a null target and stores its IntPtr in the slot. The slot
    /// must later be released with DocumentGcRootFree, or the handle stays allocated.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static unsafe DocumentGcRoot* DocumentGcRootInit(DocumentGcRoot* root)
    {
        *(void**)root = GCHandle.ToIntPtr(GCHandle.Alloc(null)).ToPointer();
        return root;
    }

    /// <summary>
    /// Releases the handle and nulls the slot. After this, the other DocumentGcRoot helpers would
    /// pass a zero IntPtr to GCHandle.FromIntPtr, which throws InvalidOperationException.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void DocumentGcRootFree(DocumentGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        handle.Free();
        *(void**)root = null;
    }

    /// <summary>
    /// Changes the target of the existing handle in place, so the pointer stored in the slot stays
    /// the same. While it is set, the normal handle keeps the Document reachable.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe DocumentGcRoot* DocumentGcRootAssign(DocumentGcRoot* root, Document t)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        handle.Target = t;
        return root;
    }

    /// <summary>
    /// Returns the handle target cast to Document, or null if nothing has been assigned.
    /// DocumentGcRootDeref performs the same steps.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe Document DocumentGcRootToDocument(DocumentGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        return (Document)handle.Target;
    }

    [SecuritySafeCritical]
    internal static unsafe Document DocumentGcRootDeref(DocumentGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        return (Document)handle.Target;
    }

    internal static unsafe ATL.ComPtrB* ComPtrBInit(ATL.ComPtrB* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    internal static unsafe ATL.ComPtrC* ComPtrCInit(ATL.ComPtrC* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    internal static unsafe IZcadDocument** ZcadDocumentPtrAddress(ATL.ZcadDocumentPtr* pointer)
    {
        return (IZcadDocument**)pointer;
    }

    /// <summary>
    /// Returns the stored pointer reinterpreted, without touching its reference count.
    /// </summary>
    internal static unsafe ATL.ZcadDocumentNoAddRef* ZcadDocumentPtrArrow(ATL.ZcadDocumentPtr* pointer)
    {
        return *(ATL.ZcadDocumentNoAddRef**)pointer;
    }

    internal static unsafe ATL.ComPtrD* ComPtrDInit(ATL.ComPtrD* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    internal static unsafe ATL.ZcadDocumentPtr* ZcadDocumentPtrInit(ATL.ZcadDocumentPtr* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    internal static unsafe void RegisterCleanupC()
    {
        _atexit_m((delegate*<void>)(&CleanupC));
    }

    /// <summary>
    /// Runs the base object construction, then zeroes the byte at offset 4 of the reactor.
    /// </summary>
    internal static unsafe ZcApDocManagerReactor* DocManagerReactorInit(ZcApDocManagerReactor* reactor)
    {
        RxObjectConstruct((ZcRxObject*)reactor);
        *(sbyte*)((byte*)reactor + 4) = 0;
        return reactor;
    }

    internal static unsafe void DocManagerReactorDestroy(ZcApDocManagerReactor* reactor)
    {
    }

    internal static void InitBaseA3Times3()
    {
        s_baseA3Times3 = s_baseA3 * 3d;
    }

    internal static void InitBaseB3Times3()
    {
        s_baseB3Times3 = s_baseB3 * 3d;
    }

    internal static void InitBaseB3Times5()
    {
        s_baseB3Times5 = s_baseB3 * 5d;
    }

    internal static void InitBaseB3Times7()
    {
        s_baseB3Times7 = s_baseB3 * 7d;
    }

    /// <summary>
    /// pData is an IntPtr from a GCHandle whose target is MgDocCBData. The handle is freed before
    /// mCB runs, so each handle serves exactly one callback and nothing leaks even if mCB throws.
    /// The local variable keeps the data alive for the call.
    /// </summary>
    internal static unsafe void _mgDocCB(void* pData)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(pData));
        MgDocCBData data = (MgDocCBData)handle.Target;
        handle.Free();
        data.mCB.Invoke(data.mData);
    }

    /// <summary>
    /// The map is destroyed by treating it as its underlying document tree.
    /// </summary>
    internal static unsafe void DestroyDocumentMap(std.DocumentMap* map)
    {
        DestroyDocumentTree((std.DocumentTree*)map);
    }

    /// <summary>
    /// The document-manager flag word uses these bits: 1 lock changed, 2 lock will change, 4 lock
    /// vetoed, 8 destroyed, 16 create started, 32 created, 64 to be destroyed, 128 create canceled,
    /// 256 became current, 512 to be activated, 1024 to be deactivated, 2048 activation changed,
    /// 4096 activated.
    /// </summary>
    internal static unsafe void DocManagerReactorAddFlag(MgDocMangerReactorImp* reactor, int flag)
    {
        int* flags = (int*)((byte*)reactor + 8);
        *flags = *flags | flag;
    }

    /// <summary>
    /// Returns true once every bit is cleared, using the same arithmetic as
    /// EditorReactorRemoveFlag.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DocManagerReactorRemoveFlag(MgDocMangerReactorImp* reactor, int flag)
    {
        int* flags = (int*)((byte*)reactor + 8);
        *flags = *flags & ~flag;
        return *flags == 0;
    }

    /// <summary>
    /// The DocumentCollection sits in a GCHandle slot at offset 28. Each document-manager callback
    /// fires only when that slot holds a collection and its own bit is set, and wraps the native
    /// document with Document.Create.
    /// </summary>
    internal static unsafe void DocManagerReactorDocumentCreateStarted(MgDocMangerReactorImp* reactor, ZcApDocument* pDocCreating)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 16) == 16)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pDocCreating));
            DocumentCollectionGcRootDeref(collection).FireDocumentCreateStarted(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentCreated(MgDocMangerReactorImp* reactor, ZcApDocument* pDocCreating)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 32) == 32)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pDocCreating));
            DocumentCollectionGcRootDeref(collection).FireDocumentCreated(e);
        }
    }

    /// <summary>
    /// The document is removed from the reactor after the event and regardless of the flag or
    /// collection check, so that bookkeeping happens even when no one listens.
    /// </summary>
    internal static unsafe void DocManagerReactorDocumentToBeDestroyed(MgDocMangerReactorImp* reactor, ZcApDocument* pDocToDestroy)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 64) == 64)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pDocToDestroy));
            DocumentCollectionGcRootDeref(collection).FireDocumentToBeDestroyed(e);
        }
        DocManagerReactorRemoveDocument(reactor, pDocToDestroy);
    }

    /// <summary>
    /// Only a file name arrives here, so the args carry a string rather than a Document.
    /// </summary>
    internal static unsafe void DocManagerReactorDocumentDestroyed(MgDocMangerReactorImp* reactor, char* fileName)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 8) == 8)
        {
            DocumentDestroyedEventArgs e = new DocumentDestroyedEventArgs(new string(fileName));
            DocumentCollectionGcRootDeref(collection).FireDocumentDestroyed(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentCreateCanceled(MgDocMangerReactorImp* reactor, ZcApDocument* pDocCreateCancelled)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 128) == 128)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pDocCreateCancelled));
            DocumentCollectionGcRootDeref(collection).FireDocumentCreationCanceled(e);
        }
    }

    /// <summary>
    /// The native lock modes are cast straight to DocumentLockMode, so the two enums must share
    /// numeric values.
    /// </summary>
    internal static unsafe void DocManagerReactorDocumentLockModeWillChange(MgDocMangerReactorImp* reactor, ZcApDocument* pDoc, ZcAp.DocLockMode myCurrentMode, ZcAp.DocLockMode myNewMode, ZcAp.DocLockMode currentMode, char* pGlobalCmdName)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 2) == 2)
        {
            DocumentLockModeWillChangeEventArgs e = new DocumentLockModeWillChangeEventArgs((DocumentLockMode)myCurrentMode, (DocumentLockMode)myNewMode, (DocumentLockMode)currentMode, Document.Create(pDoc), new string(pGlobalCmdName));
            DocumentCollectionGcRootDeref(collection).FireDocumentLockModeWillChange(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentLockModeChangeVetoed(MgDocMangerReactorImp* reactor, ZcApDocument* pDoc, char* pGlobalCmdName)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 4) == 4)
        {
            DocumentLockModeChangeVetoedEventArgs e = new DocumentLockModeChangeVetoedEventArgs(new string(pGlobalCmdName), Document.Create(pDoc));
            DocumentCollectionGcRootDeref(collection).FireDocumentLockModeChangeVetoed(e);
        }
    }

    /// <summary>
    /// Handlers can veto through IsVetoed. The veto is checked only when the event was actually
    /// raised, then passed to DocManagerReactorVeto with the reactor pointer cast to
    /// ZcApDocManagerReactor*.
    /// </summary>
    internal static unsafe void DocManagerReactorDocumentLockModeChanged(MgDocMangerReactorImp* reactor, ZcApDocument* pDoc, ZcAp.DocLockMode myPreviousMode, ZcAp.DocLockMode myCurrentMode, ZcAp.DocLockMode currentMode, char* pGlobalCmdName)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 1) == 1)
        {
            DocumentLockModeChangedEventArgs e = new DocumentLockModeChangedEventArgs((DocumentLockMode)myPreviousMode, (DocumentLockMode)myCurrentMode, (DocumentLockMode)currentMode, Document.Create(pDoc), new string(pGlobalCmdName));
            DocumentCollectionGcRootDeref(collection).FireDocumentLockModeChanged(e);
            if (e.IsVetoed)
            {
                DocManagerReactorVeto((ZcApDocManagerReactor*)reactor);
            }
        }
    }

    internal static unsafe void DocManagerReactorDocumentBecameCurrent(MgDocMangerReactorImp* reactor, ZcApDocument* pDoc)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 256) == 256)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pDoc));
            DocumentCollectionGcRootDeref(collection).FireDocumentBecameCurrent(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentToBeActivated(MgDocMangerReactorImp* reactor, ZcApDocument* pActivatingDoc)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 512) == 512)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pActivatingDoc));
            DocumentCollectionGcRootDeref(collection).FireDocumentToBeActivated(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentToBeDeactivated(MgDocMangerReactorImp* reactor, ZcApDocument* pDeActivatedDoc)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 1024) == 1024)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pDeActivatedDoc));
            DocumentCollectionGcRootDeref(collection).FireDocumentToBeDeactivated(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentActivationChanged(MgDocMangerReactorImp* reactor, [MarshalAs(UnmanagedType.U1)] bool bActivation)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 2048) == 2048)
        {
            DocumentActivationChangedEventArgs e = new DocumentActivationChangedEventArgs(bActivation);
            DocumentCollectionGcRootDeref(collection).FireDocumentActivationChanged(e);
        }
    }

    internal static unsafe void DocManagerReactorDocumentActivated(MgDocMangerReactorImp* reactor, ZcApDocument* pActivatedDoc)
    {
        DocumentCollectionGcRoot* collection = (DocumentCollectionGcRoot*)((byte*)reactor + 28);
        if (DocumentCollectionGcRootToCollection(collection) != null && (*(int*)((byte*)reactor + 8) & 4096) == 4096)
        {
            DocumentCollectionEventArgs e = new DocumentCollectionEventArgs(Document.Create(pActivatedDoc));
            DocumentCollectionGcRootDeref(collection).FireDocumentActivated(e);
        }
    }

    /// <summary>
    /// The end iterator is the node pointer stored at offset 4 of the tree.
    /// </summary>
    internal static unsafe std.DocumentIterator* DocumentTreeEnd(std.DocumentTree* tree, std.DocumentIterator* result)
    {
        *(void**)result = *(void**)((byte*)tree + 4);
        return result;
    }

    /// <summary>
    /// The DocumentCollection slot helpers follow the same Init, Assign, read and Free lifecycle as
    /// the Document ones, with the same InvalidOperationException after Free.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static unsafe DocumentCollectionGcRoot* DocumentCollectionGcRootInit(DocumentCollectionGcRoot* root)
    {
        *(void**)root = GCHandle.ToIntPtr(GCHandle.Alloc(null)).ToPointer();
        return root;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void DocumentCollectionGcRootFree(DocumentCollectionGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        handle.Free();
        *(void**)root = null;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe DocumentCollectionGcRoot* DocumentCollectionGcRootAssign(DocumentCollectionGcRoot* root, DocumentCollection t)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        handle.Target = t;
        return root;
    }

    /// <summary>
    /// Returns null when no collection has been assigned, which is what lets the document-manager
    /// callbacks skip raising events.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe DocumentCollection DocumentCollectionGcRootToCollection(DocumentCollectionGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        return (DocumentCollection)handle.Target;
    }

    [SecuritySafeCritical]
    internal static unsafe DocumentCollection DocumentCollectionGcRootDeref(DocumentCollectionGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(void**)root));
        return (DocumentCollection)handle.Target;
    }

    internal static unsafe ATL.ComPtrE* ComPtrEInit(ATL.ComPtrE* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    internal static unsafe IZcadDocuments** ZcadDocumentsPtrAddress(ATL.ZcadDocumentsPtr* pointer)
    {
        return (IZcadDocuments**)pointer;
    }

    internal static unsafe ATL.ZcadDocumentsNoAddRef* ZcadDocumentsPtrArrow(ATL.ZcadDocumentsPtr* pointer)
    {
        return *(ATL.ZcadDocumentsNoAddRef**)pointer;
    }

    internal static unsafe IZcadDocument* ZcadDocumentPtrGet(ATL.ZcadDocumentPtr* pointer)
    {
        return *(IZcadDocument**)pointer;
    }

    /// <summary>
    /// Two iterators are equal when they point at the same node; DocumentConstIteratorNotEquals is
    /// its negation.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DocumentConstIteratorEquals(std.DocumentConstIterator* iterator, std.DocumentConstIterator* _Right)
    {
        return *(void**)iterator == *(void**)_Right;
    }

    /// <summary>
    /// Frees only the GCHandle at offset 4; the native document pointer at offset 0 is left
    /// untouched.
    /// </summary>
    internal static unsafe void DestroyDocumentPair(std.DocumentPair* pair)
    {
        DocumentGcRootFree((DocumentGcRoot*)((byte*)pair + 4));
    }

    internal static unsafe void DestroyDocumentEntry(std.DocumentEntry* entry)
    {
        DocumentGcRootFree((DocumentGcRoot*)((byte*)entry + 4));
    }

    internal static unsafe std.DocumentIterator* DocumentTreeLowerBound(std.DocumentTree* tree, std.DocumentIterator* result, ZcApDocument** _Keyval)
    {
        *(void**)result = DocumentTreeLowerBoundNode(tree, _Keyval);
        return result;
    }

    internal static unsafe std.DocumentIteratorRange* DocumentTreeEqualRange(std.DocumentTree* tree, std.DocumentIteratorRange* result, ZcApDocument** _Keyval)
    {
        DocumentTreeEqualRangeCore(tree, result, _Keyval);
        return result;
    }

    /// <summary>
    /// Deletes the pointer stored at offset 4 of the tree value.
    /// </summary>
    internal static unsafe void DestroyDocumentTreeVal(std.DocumentTreeVal* treeVal)
    {
        delete(*(void**)((byte*)treeVal + 4));
    }

    /// <summary>
    /// The key starts at offset 12 of a node, the same address DocumentNodeValue and the iterator
    /// Arrow helpers return, because each pair begins with its document pointer.
    /// </summary>
    internal static unsafe ZcApDocument** DocumentNodeKey(std.DocumentTreeNodes._Node* _Pnode)
    {
        return (ZcApDocument**)((byte*)_Pnode + 12);
    }

    internal static unsafe std.DocumentPairAllocator* DocumentPairAllocatorInit(std.DocumentPairAllocator* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Orders by raw pointer address, so the tree sorts documents by where they sit in memory, not
    /// by creation order or name.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DocumentPtrLessInvoke(std.DocumentPtrLess* comparer, ZcApDocument** _Left, ZcApDocument** _Right)
    {
        return *_Left < *_Right;
    }

    internal static unsafe ATL.ComPtrF* ComPtrFInit(ATL.ComPtrF* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    /// <summary>
    /// Only the node pointer is stored; the iterator is a single pointer.
    /// </summary>
    internal static unsafe std.DocumentIterator* DocumentIteratorInit(std.DocumentIterator* iterator, std.DocumentTreeNodes._Node* _Pnode, std.DocumentTreeVal* _Plist)
    {
        *(std.DocumentTreeNodes._Node**)iterator = _Pnode;
        return iterator;
    }

    internal static unsafe std.DocumentPair* DocumentIteratorArrow(std.DocumentIterator* iterator)
    {
        return (std.DocumentPair*)(*(byte**)iterator + 12);
    }

    internal static unsafe std.DocumentTreeNodes._Node* DocumentNodeHolderGet(std.DocumentNodeHolder* holder)
    {
        return *(std.DocumentTreeNodes._Node**)holder;
    }

    /// <summary>
    /// Copies the document pointer and allocates a new GCHandle to the same target. The pair
    /// therefore owns its own handle, independent of _Val2, and must be released through
    /// DestroyDocumentPair. Freeing _Val2 does not affect it.
    /// </summary>
    internal static unsafe std.DocumentPair* DocumentPairInit(std.DocumentPair* pair, ZcApDocument** _Val1, DocumentGcRoot* _Val2)
    {
        *(ZcApDocument**)pair = *_Val1;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(void**)_Val2));
        *(void**)((byte*)pair + 4) = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target)).ToPointer();
        return pair;
    }

    internal static unsafe std.DocumentPair* DocumentNodeValue(std.DocumentTreeNodes._Node* _Pnode)
    {
        return (std.DocumentPair*)((byte*)_Pnode + 12);
    }

    [SpecialName]
    internal static unsafe std.DocumentPairAllocator* DocumentPairAllocatorInit(std.DocumentPairAllocator* allocator, std.DocumentPairAllocator* other)
    {
        return allocator;
    }

    /// <summary>
    /// Frees the node's memory with delete.
    /// </summary>
    internal static unsafe void DeallocateDocumentNode(std.DocumentNodeAllocator* allocator, std.DocumentTreeNodes._Node* _Ptr, uint count)
    {
        delete(_Ptr);
    }

    internal static unsafe ATL.ZcadDocumentsPtr* ZcadDocumentsPtrInit(ATL.ZcadDocumentsPtr* pointer)
    {
        *(void**)pointer = null;
        return pointer;
    }

    internal static unsafe std.DocumentConstIterator* DocumentConstIteratorInit(std.DocumentConstIterator* iterator, std.DocumentTreeNodes._Node* _Pnode, std.DocumentTreeVal* _Plist)
    {
        *(std.DocumentTreeNodes._Node**)iterator = _Pnode;
        return iterator;
    }

    internal static unsafe std.DocumentPair* DocumentConstIteratorArrow(std.DocumentConstIterator* iterator)
    {
        return (std.DocumentPair*)(*(byte**)iterator + 12);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DocumentConstIteratorNotEquals(std.DocumentConstIterator* iterator, std.DocumentConstIterator* _Right)
    {
        return *(void**)iterator != *(void**)_Right;
    }

    /// <summary>
    /// Same steps as DocumentPairInit. The entry gets its own GCHandle, which DestroyDocumentEntry
    /// later frees.
    /// </summary>
    internal static unsafe std.DocumentEntry* DocumentEntryInit(std.DocumentEntry* entry, ZcApDocument** _Val1, DocumentGcRoot* _Val2)
    {
        *(ZcApDocument**)entry = *_Val1;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(void**)_Val2));
        *(void**)((byte*)entry + 4) = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target)).ToPointer();
        return entry;
    }
}
