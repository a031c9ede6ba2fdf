/*
 * Connects native editor reactors, point monitors and jigs to their managed objects. Each native
 * object keeps, 8 bytes in, a slot holding a GCHandle to its managed counterpart: an Editor, a
 * handler delegate, a Jig or a DrawJig. The Root Init, Assign, Get and Free helpers create,
 * retarget, read and release these handles; Init must come first, and Free ends the slot's use.
 * Reactor callbacks fetch the Editor through the slot, wrap the native arguments in event-args
 * objects and raise the matching Fire event. Jig callbacks call into the managed jig and turn its
 * results or exceptions into native status codes or pointers. The rest is a growable window-handle
 * array, element accessors for native arrays, fixed-value drawable stubs and initializers that set
 * static doubles to 3, 5 or 7 times other fields.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Runtime;

unsafe internal partial class Module1
{
    /// <summary>
    /// Reads the Editor through the handle slot 8 bytes into the reactor, builds the result from
    /// the status plus the value and keyword pointed to, and raises the event before returning.
    /// retValue is dereferenced here, so it must point at a valid int.
    /// </summary>
    internal static unsafe void ReactorPromptedForInteger(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, int* retValue, char** pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForInteger(new PromptIntegerResultEventArgs(new PromptIntegerResult(returnStatus, *retValue, *pKeyword)));
    }

    /// <summary>
    /// The default, prompt, flags and keywords are handed to the options object as the raw pointers
    /// and values received; nothing is converted in this method.
    /// </summary>
    internal static unsafe void ReactorPromptingForDouble(MgInputContextReactorImp* a, double* dfault, char* promptString, int initGetFlags, char* pKeywords)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForDouble(new PromptDoubleOptionsEventArgs(new PromptDoubleOptions(dfault, promptString, initGetFlags, pKeywords)));
    }

    /// <summary>
    /// returnValue is dereferenced here, so it must not be null.
    /// </summary>
    internal static unsafe void ReactorPromptedForDouble(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, double* returnValue, char** pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForDouble(new PromptDoubleResultEventArgs(new PromptDoubleResult(returnStatus, *returnValue, *pKeyword)));
    }

    internal static unsafe void ReactorPromptingForEntity(MgInputContextReactorImp* a, char* promptString, int initGetFlags, char* pKeywords)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForEntity(new PromptEntityOptionsEventArgs(new PromptEntityOptions(promptString, initGetFlags, pKeywords, true)));
    }

    /// <summary>
    /// The picked id and point stay pointers here and are not read, unlike the integer and double
    /// results above.
    /// </summary>
    internal static unsafe void ReactorPromptedForEntity(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, ZcDbObjectId* entPicked, ZcGePoint3d* pickPoint, char* pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForEntity(new PromptEntityResultEventArgs(new PromptEntityResult(returnStatus, entPicked, pickPoint, pKeyword)));
    }

    internal static unsafe void ReactorPromptingForNestedEntity(MgInputContextReactorImp* a, char* promptString, int pickFlag, int initGetFlags, char* pKeywords)
    {
        // Inverts the flag into 0 or 1. A pickFlag of 0 gives 1, and any nonzero value, such as 1
        // or 4, gives 0. That number becomes the second options argument.
        int num = ((pickFlag == 0) ? 1 : 0);
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForNestedEntity(new PromptNestedEntityOptionsEventArgs(new PromptNestedEntityOptions(promptString, num, initGetFlags, pKeywords)));
    }

    internal static unsafe void ReactorPromptedForNestedEntity(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, ZcDbObjectId entPicked, ZcGePoint3d* pickPoint, ZcGeMatrix3d* xform, resbuf* referenceStack, char* pKeyword)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForNestedEntity(new PromptNestedEntityResultEventArgs(new PromptNestedEntityResult(returnStatus, entPicked, pickPoint, xform, referenceStack, pKeyword)));
    }

    /// <summary>
    /// The points array and entity mask go to the event args beside the options object, not into
    /// it.
    /// </summary>
    internal static unsafe void ReactorPromptingForSelection(MgInputContextReactorImp* a, char* pPrompt, int initGetFlags, char* pKeywords, char* pSSControls, NativePoint3dArray* points, resbuf* entMask)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptingForSelection(new PromptSelectionOptionsEventArgs(new PromptSelectionOptions(pPrompt, initGetFlags, pKeywords, pSSControls), points, entMask));
    }

    internal static unsafe void ReactorPromptedForSelection(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, NativeObjectIdArray* ss)
    {
        // The status is passed as its integer value because this result constructor takes an int.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptedForSelection(new PromptSelectionResultEventArgs(new PromptSelectionResult((int)returnStatus, ss)));
    }

    internal static unsafe void ReactorDragging(MgInputContextReactorImp* a, char* promptString)
    {
        // new string copies the native prompt into a managed string, so handlers never hold the
        // native buffer after the callback returns.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireDragging(new DraggingEventArgs(new string(promptString)));
    }

    /// <summary>
    /// The pick point and vector are forwarded as pointers, together with the status.
    /// </summary>
    internal static unsafe void ReactorDraggingEnded(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, ZcGePoint3d* pickPoint, ZcGeVector3d* vec)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireDraggingEnded(new DraggingEndedEventArgs(returnStatus, pickPoint, vec));
    }

    /// <summary>
    /// The native call carries no data, so a fresh empty EventArgs is raised. The leaving callback
    /// below does the same.
    /// </summary>
    internal static unsafe void ReactorEnteringQuiescentState(MgInputContextReactorImp* a)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireEnteringQuiescentState(new EventArgs());
    }

    internal static unsafe void ReactorLeavingQuiescentState(MgInputContextReactorImp* a)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireLeavingQuiescentState(new EventArgs());
    }

    /// <summary>
    /// The flags, service and both id arrays are passed as raw pointers into the args, with no copy
    /// made here.
    /// </summary>
    internal static unsafe void ReactorSelectionAdded(MgInputContextReactorImp* a, int ssgetFlags, ZcEdSelectionSetService* service, NativeObjectIdArray* selectionSet, NativeObjectIdArray* subSelectionSet)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireSelectionAdded(new SelectionAddedEventArgs(ssgetFlags, service, selectionSet, subSelectionSet));
    }

    /// <summary>
    /// Besides the arrays, the index lists of removed entries and removed subentities are forwarded
    /// unchanged.
    /// </summary>
    internal static unsafe void ReactorSelectionRemoved(MgInputContextReactorImp* a, int ssgetFlags, ZcEdSelectionSetService* service, NativeObjectIdArray* selectionSet, NativeObjectIdArray* subSelectionSet, NativeIntArray* removeIndexes, NativeSubIntArray* removeSubentIndexes)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FireSelectionRemoved(new SelectionRemovedEventArgs(ssgetFlags, service, selectionSet, subSelectionSet, removeIndexes, removeSubentIndexes));
    }

    internal static unsafe void ReactorSelectionModeAdded(MgInputContextReactorImp* a, int ssgetFlags, int ssgetMode, ZcEdSelectionSetService* service, NativeObjectIdArray* selectionSet, resbuf* rbPoints)
    {
    }

    internal static unsafe void ReactorSelectionModeRemoved(MgInputContextReactorImp* a, int ssgetFlags, int ssgetMode, ZcEdSelectionSetService* service, NativeObjectIdArray* selectionSet, resbuf* rbPoints, NativeIntArray* removeIndexes, NativeSubIntArray* removeSubentIndexes)
    {
    }

    /// <summary>
    /// Forwards the final status and the selection set as they stand when the selection prompt
    /// ends.
    /// </summary>
    internal static unsafe void ReactorPromptForSelectionEnding(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, int ssgetFlags, ZcEdSelectionSetService* service, NativeObjectIdArray* selectionSet)
    {
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptForSelectionEnding(new PromptForSelectionEndingEventArgs(returnStatus, ssgetFlags, service, selectionSet));
    }

    internal static unsafe void ReactorPromptForEntityEnding(MgInputContextReactorImp* a, Zcad.PromptStatus returnStatus, ZcDbObjectId* pickedEntity, ZcGePoint3d* pickedPoint, ZcEdSelectionSetService* service)
    {
        // No keyword is passed, so the result carries none for this ending event.
        EditorRootDeref((EditorGcRoot*)((byte*)a + 8L)).FirePromptForEntityEnding(new PromptForEntityEndingEventArgs(new PromptEntityResult(returnStatus, pickedEntity, pickedPoint, (char*)null), service));
    }

    /// <summary>
    /// Delegate.Combine with a null current handler returns b itself, so the first add just stores
    /// b. Later adds build a multicast list, and the result is written back into the same handle.
    /// </summary>
    internal static unsafe void AddPointMonitorHandler(MgPointMonitorImp* a, PointMonitorEventHandler b)
    {
        // The point monitor keeps its handler handle 8 bytes past its start, after its table.
        PointMonitorGcRoot* root = (PointMonitorGcRoot*)((byte*)a + 8L);
        PointMonitorEventHandler handler = PointMonitorRootGet(root);
        handler = (PointMonitorEventHandler)Delegate.Combine(handler, b);
        PointMonitorRootAssign(root, handler);
    }

    /// <summary>
    /// Returns true once no handler is left. Example: with only b registered, Delegate.Remove
    /// yields null, null is stored and true comes back. If b is absent or others remain, the list
    /// is kept and false is returned. The bool is marshalled as one byte.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool RemovePointMonitorHandler(MgPointMonitorImp* a, PointMonitorEventHandler b)
    {
        PointMonitorGcRoot* root = (PointMonitorGcRoot*)((byte*)a + 8L);
        PointMonitorEventHandler handler = PointMonitorRootGet(root);
        handler = (PointMonitorEventHandler)Delegate.Remove(handler, b);
        PointMonitorRootAssign(root, handler);
        return handler == null;
    }

    internal static unsafe ZcEdInputPointMonitorResult_Zrx* InitPointMonitorResult(ZcEdInputPointMonitorResult_Zrx* a)
    {
        // Initializes the string member at byte offset 4 in place and returns the same pointer,
        // constructor-style. DestroyPointMonitorResult must release that member exactly once.
        AtlStringInit((ATL.cw*)((byte*)a + 4L));
        return a;
    }

    internal static unsafe void DestroyPointMonitorResult(ZcEdInputPointMonitorResult_Zrx* a)
    {
        // Frees the string member that InitPointMonitorResult set up at the same offset.
        AtlStringFree((ATL.cw*)((byte*)a + 4L));
    }

    /// <summary>
    /// Allocates a normal GCHandle with no target and stores its value in the slot's first 4 bytes.
    /// Assign later retargets this handle rather than allocating another. Each Init needs one
    /// matching Free, or the handle stays allocated and keeps any target alive.
    /// </summary>
    [global::System.Security.SecuritySafeCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe EditorGcRoot* EditorRootInit(EditorGcRoot* a)
    {
        global::System.IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
        *(int*)a = (int)intPtr.ToPointer();
        return a;
    }

    /// <summary>
    /// Allocates the handle already pointing at t, so no separate Assign is needed. The slot format
    /// matches the other overload.
    /// </summary>
    internal static unsafe EditorGcRoot* EditorRootInit(EditorGcRoot* a, Editor t)
    {
        IntPtr intPtr = (IntPtr)GCHandle.Alloc(t);
        *(int*)a = (int)intPtr.ToPointer();
        return a;
    }

    /// <summary>
    /// Frees the handle and then writes 0 into the slot, so a zero slot marks a released root.
    /// </summary>
    [global::System.Security.SecurityCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void EditorRootFree(EditorGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Free();
        *(int*)a = 0;
    }

    /// <summary>
    /// Changes only the target of the existing handle; the slot value stays the same. Assigning
    /// null drops the Editor but keeps the handle allocated until Free.
    /// </summary>
    [global::System.Security.SecurityCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe EditorGcRoot* EditorRootAssign(EditorGcRoot* a, Editor t)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Target = t;
        return a;
    }

    /// <summary>
    /// Copies the Editor held by root r into this root's own handle. The two handles stay separate
    /// and share only the target object.
    /// </summary>
    internal static unsafe EditorGcRoot* EditorRootAssign(EditorGcRoot* a, EditorGcRoot* r)
    {
        Editor editor = Module1.EditorRootGet(r);
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Target = editor;
        return a;
    }

    /// <summary>
    /// Casts the handle's target to Editor. A root whose target is null yields null.
    /// </summary>
    [global::System.Security.SecuritySafeCritical]
    internal static unsafe Editor EditorRootGet(EditorGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        return (Editor)gcHandle.Target;
    }

    /// <summary>
    /// Performs the same read as EditorRootGet; this is the entry point the reactor callbacks use.
    /// </summary>
    [global::System.Security.SecuritySafeCritical]
    internal static unsafe Editor EditorRootDeref(EditorGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        return (Editor)gcHandle.Target;
    }

    /// <summary>
    /// A holder keeps its root 8 bytes in, the same place every native object here uses.
    /// </summary>
    internal static unsafe PointMonitorEventHandler GetPointMonitorHandler(PointMonitorRootHolder* a)
    {
        return Module1.PointMonitorRootGet((PointMonitorGcRoot*)((byte*)a + 8L));
    }

    internal static unsafe void SetPointMonitorHandler(PointMonitorRootHolder* a, PointMonitorEventHandler pRCW)
    {
        Module1.PointMonitorRootAssign((PointMonitorGcRoot*)((byte*)a + 8L), pRCW);
    }

    internal static unsafe void DestroyInputPointMonitor(ZcEdInputPointMonitor* a)
    {
    }

    /// <summary>
    /// Uses the same scheme as the editor root: a targetless handle whose value fills the slot,
    /// retargeted by Assign and released by Free.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough]
    [global::System.Security.SecuritySafeCritical]
    internal static unsafe PointMonitorGcRoot* PointMonitorRootInit(PointMonitorGcRoot* a)
    {
        global::System.IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
        *(int*)a = (int)intPtr.ToPointer();
        return a;
    }

    /// <summary>
    /// Frees the delegate handle and then clears the slot to 0.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough]
    [global::System.Security.SecurityCritical]
    internal static unsafe void PointMonitorRootFree(PointMonitorGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Free();
        *(int*)a = 0;
    }

    /// <summary>
    /// Replaces the whole delegate, so callers combine or remove first and then store the result,
    /// as the add and remove methods do.
    /// </summary>
    [global::System.Security.SecurityCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe PointMonitorGcRoot* PointMonitorRootAssign(PointMonitorGcRoot* a, PointMonitorEventHandler t)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Target = t;
        return a;
    }

    [global::System.Security.SecuritySafeCritical]
    internal static unsafe PointMonitorEventHandler PointMonitorRootGet(PointMonitorGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        return (PointMonitorEventHandler)gcHandle.Target;
    }

    /// <summary>
    /// Lays the array out as four ints: buffer pointer at 0, capacity in elements at 4, count at 8
    /// and grow length at 12. The count always starts at 0.
    /// </summary>
    internal static unsafe WindowArray* WindowArrayInit(WindowArray* a, int initPhysicalLength, int initGrowLength)
    {
        *(int*)a = 0;
        *(int*)((byte*)a + 4L) = initPhysicalLength;
        *(int*)((byte*)a + 8L) = 0;
        *(int*)((byte*)a + 12L) = initGrowLength;
        // A capacity of 0 or less skips allocation and leaves the buffer pointer at 0 until a
        // Resize.
        if (initPhysicalLength > 0)
        {
            Module1.WindowArrayAllocate(a);
        }
        return a;
    }

    internal static unsafe void WindowArrayFree(WindowArray* a)
    {
        // Hands the current buffer and capacity to Release, which frees the buffer only when it is
        // not null.
        Module1.WindowArrayRelease(a, (HWND__**)(*(int*)a), (uint)(*(int*)((byte*)a + 4L)));
    }

    internal static unsafe HWND__** WindowArrayAt(WindowArray* a, int b)
    {
        // Returns the address of slot b, base plus b*4 bytes, since each handle is 4 bytes wide; b
        // = 3 gives base + 12. There is no range check, so b must stay below the count.
        return (HWND__**)(b * 4 + *(int*)a);
    }

    internal static unsafe int WindowArrayAdd(WindowArray* a, HWND__** value)
    {
        // Inserts at index count, which is the end of the array.
        Module1.WindowArrayInsertAt(a, *(int*)((byte*)a + 8L), value);
        // The count is read after the insert, so this is the new element's index when the insert
        // raised the count by one.
        return *(int*)((byte*)a + 8L) - 1;
    }

    internal static unsafe int WindowArrayCount(WindowArray* a)
    {
        return *(int*)((byte*)a + 8L);
    }

    /// <summary>
    /// Sizes the buffer at 4 bytes per element. Capacities up to 1073741823 fit in a uint after the
    /// shift. Larger ones saturate to uint.MaxValue so the product cannot wrap to a small size;
    /// 1073741824*4 would wrap to 0.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool WindowArrayAllocate(WindowArray* a)
    {
        uint num = (uint)(*(int*)((byte*)a + 4L));
        uint num2;
        if (num <= 1073741823u)
        {
            num2 = num << 2;
        }
        else
        {
            num2 = uint.MaxValue;
        }
        void* ptr = NewArray(num2);
        *(int*)a = (int)ptr;
        // On failure the capacity and count are both set to 0 to match the null buffer, so no
        // later access reaches the lost elements.
        if (ptr == null)
        {
            *(int*)((byte*)a + 4L) = 0;
            *(int*)((byte*)a + 8L) = 0;
            return false;
        }
        return true;
    }

    /// <summary>
    /// Frees only a non-null buffer and reports true in every case.
    /// </summary>
    [return: global::System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool WindowArrayRelease(WindowArray* a, HWND__** pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    /// <summary>
    /// Moves the contents into a new buffer of b elements and frees the old one.
    /// </summary>
    internal static unsafe WindowArray* WindowArrayResize(WindowArray* a, int b)
    {
        int num = *(int*)((byte*)a + 4L);
        // A request equal to the current capacity, or a negative one, leaves the array untouched.
        if (b == num || b < 0)
        {
            return a;
        }
        // Keeps the old buffer and capacity so data can be copied out of it and it can be released
        // afterwards.
        HWND__** ptr = (HWND__**)(*(int*)a);
        uint num2 = (uint)num;
        *(int*)((byte*)a + 4L) = b;
        *(int*)a = 0;
        // Shrinking clamps the count. With capacity 8 and count 5, resizing to 3 leaves count 3,
        // so only 3 handles are copied.
        if (b < *(int*)((byte*)a + 8L))
        {
            *(int*)((byte*)a + 8L) = b;
        }
        // b = 0 skips allocation, leaving a null buffer and a count of 0.
        if (b != 0 && Module1.WindowArrayAllocate(a))
        {
            uint num3 = (uint)(*(int*)((byte*)a + 8L));
            uint num4 = (uint)(*(int*)((byte*)a + 4L));
            HWND__** ptr2 = (HWND__**)(*(int*)a);
            if (num3 > 0u)
            {
                // Copies count*4 bytes into a buffer bounded by capacity*4. After the clamp the
                // count never exceeds b, so the copy fits.
                memcpy_s((void*)ptr2, num4 << 2, (void*)ptr, num3 << 2);
            }
        }
        // The old buffer is freed on every path past the early return. That includes a failed
        // allocation, where the contents are dropped and capacity and count are both 0.
        Module1.WindowArrayRelease(a, ptr, num2);
        return a;
    }

    /// <summary>
    /// Sizes are given in elements and turned into bytes by the shift. A count of 0 copies nothing.
    /// When source and destination share a buffer, memmove_s is used because the ranges may
    /// overlap; otherwise memcpy_s is used. Both are bounded by nBufLen*4.
    /// </summary>
    internal static unsafe void CopyWindowHandles(HWND__** pDest, uint nBufLen, HWND__** pSource, uint nCount, [global::System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)] bool bMove, [global::System.Runtime.InteropServices.MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        if (nCount > 0u)
        {
            if (bSameBuffer)
            {
                memmove_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
                return;
            }
            memcpy_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
        }
    }

    internal static void InitTripledValue1()
    {
        // Takes the value of jtz at call time, so it must run after jtz is set; later changes to
        // jtz are not reflected. Example: jtz = 2.5 gives jtt = 7.5.
        jtt = jtz * 3d;
    }

    internal static void InitTripledStep1()
    {
        // This group derives jub, jtw and juc as 3, 5 and 7 times juf. For juf = 0.5 they become
        // 1.5, 2.5 and 3.5.
        jub = juf * 3d;
    }

    internal static void InitFivefoldStep1()
    {
        jtw = juf * 5d;
    }

    internal static void InitSevenfoldStep1()
    {
        juc = juf * 7d;
    }

    internal static void InitTripledValue2()
    {
        // Group 2 repeats the pattern: juz from jvf, then jvh, jvc and jvi from jvl.
        juz = jvf * 3d;
    }

    internal static void InitTripledStep2()
    {
        jvh = jvl * 3d;
    }

    internal static void InitFivefoldStep2()
    {
        jvc = jvl * 5d;
    }

    internal static void InitSevenfoldStep2()
    {
        jvi = jvl * 7d;
    }

    internal static void InitTripledValue3()
    {
        // Group 3 repeats the pattern: jwf from jwl, then jwn, jwi and jwo from jwr.
        jwf = jwl * 3d;
    }

    internal static void InitTripledStep3()
    {
        jwn = jwr * 3d;
    }

    internal static void InitFivefoldStep3()
    {
        jwi = jwr * 5d;
    }

    internal static void InitSevenfoldStep3()
    {
        jwo = jwr * 7d;
    }

    internal static void InitTripledValue4()
    {
        // Group 4 repeats the pattern: jxl from jxr, then jxt, jxo and jxu from jxx.
        jxl = jxr * 3d;
    }

    internal static void InitTripledStep4()
    {
        jxt = jxx * 3d;
    }

    internal static void InitFivefoldStep4()
    {
        jxo = jxx * 5d;
    }

    internal static void InitSevenfoldStep4()
    {
        jxu = jxx * 7d;
    }

    internal static void InitTripledValue5()
    {
        // Group 5 repeats the pattern: jyr from jyx, then jyz, jyu and jza from jzd.
        jyr = jyx * 3d;
    }

    internal static void InitTripledStep5()
    {
        jyz = jzd * 3d;
    }

    internal static void InitFivefoldStep5()
    {
        jyu = jzd * 5d;
    }

    internal static void InitSevenfoldStep5()
    {
        jza = jzd * 7d;
    }

    internal static unsafe ZcDbObjectId* ObjectIdArrayAt(NativeObjectIdArray* a, int b)
    {
        // The base pointer is read at native width from offset 0, but elements are 4 bytes apart,
        // so index 5 is at base + 20. The length sits at offset 8. There is no range check.
        return (ZcDbObjectId*)(b * 4 + *(nint*)a);
    }

    internal static unsafe int ObjectIdArrayLength(NativeObjectIdArray* a)
    {
        return *(int*)((byte*)a + 8L);
    }

    internal static unsafe ZcGeCurve3d** CurveArrayAt(CurveArray* a, int b)
    {
        // Each slot holds a 4-byte curve pointer; the length is read from offset 8, as in the
        // other arrays.
        return (ZcGeCurve3d**)(b * 4 + *(int*)a);
    }

    internal static unsafe int CurveArrayLength(CurveArray* a)
    {
        return *(int*)((byte*)a + 8L);
    }

    internal static unsafe NativeObjectIdArray* NestedIdArrayAt(NestedIdArray* a, int b)
    {
        // Each element is a whole 16-byte object id array, so index 2 is at base + 32.
        return (NativeObjectIdArray*)(b * 16 + *(int*)a);
    }

    internal static unsafe int NestedIdArrayLength(NestedIdArray* a)
    {
        return *(int*)((byte*)a + 8L);
    }

    internal static unsafe int* IntArrayAt(NativeIntArray* a, int b)
    {
        // Returns the address of element b at a 4-byte stride, without checking the range.
        return (int*)(b * 4 + *(int*)a);
    }

    internal static unsafe void* AllocateMemory(uint size)
    {
        return Allocate(size);
    }

    internal static unsafe void FreeMemory(void* p)
    {
        // A null pointer is skipped, so callers may free unconditionally.
        if (p != null)
        {
            DeleteSingle(p);
        }
    }

    internal static unsafe ZcGiDrawable.DrawableType GetDrawableType(ZcGiDrawable* a)
    {
        // Every drawable reports geometry, whatever a points to.
        return ZcGiDrawable.DrawableType.kGeometry;
    }

    internal static unsafe uint GetViewportDrawLogicalFlags(ZcGiDrawable* a, ZcGiViewportDraw* vd)
    {
        // Reports no logical flags for any viewport.
        return 0u;
    }

    internal static unsafe int RolloverHit(ZcGiDrawable* a, uint nSubentId, uint nMouseFlags, int bReset)
    {
        // Always reports 0 and ignores the subentity, mouse flags and reset argument.
        return 0;
    }

    internal static unsafe int IsEntityPlanar(ZcDbEntity* a)
    {
        // Reports the entity as not planar. GetEntityPlane below agrees by returning
        // eNotApplicable and writing neither output.
        return 0;
    }

    internal static unsafe Zcad.ErrorStatus GetEntityPlane(ZcDbEntity* a, ZcGePlane* b, ZcDb.Planarity* e)
    {
        return Zcad.ErrorStatus.eNotApplicable;
    }

    internal static unsafe void DestroyEntity(ZcDbEntity* a)
    {
        // Tears the entity down through its database-object base part.
        DestructBase((ZcDbObject*)a);
    }

    internal static void InitTripledValue6()
    {
        // Group 6 repeats the pattern: jzz from kag, then kai, kad and kaj from kam.
        jzz = kag * 3d;
    }

    internal static void InitTripledStep6()
    {
        kai = kam * 3d;
    }

    internal static void InitFivefoldStep6()
    {
        kad = kam * 5d;
    }

    internal static void InitSevenfoldStep6()
    {
        kaj = kam * 7d;
    }

    /// <summary>
    /// Runs the managed sampler and turns its outcome into a native drag status. Managed exceptions
    /// never reach the native caller.
    /// </summary>
    internal static unsafe ZcEdJig.DragStatus JigSampler(ZcMgJig* a)
    {
        try
        {
            JigGcRoot* root = (JigGcRoot*)((byte*)a + 8L);
            Jig jig = JigRootGet(root);
            SamplerStatus status = JigRootGet(root).Sampler(jig.Prompts);
            // The keyword check comes first. When the prompt result is Keyword, the prompts'
            // DragStatus is returned even if the sampler said NoChange or Cancel.
            if (JigRootGet(root).Prompts.Result.Status == PromptStatus.Keyword)
            {
                return JigRootGet(root).Prompts.DragStatus;
            }
            switch (status)
            {
                case SamplerStatus.OK:
                    // OK defers to whatever drag status the prompts object holds.
                    return JigRootGet(root).Prompts.DragStatus;
                case SamplerStatus.NoChange:
                    return ZcEdJig.DragStatus.NoChange;
                case SamplerStatus.Cancel:
                    return ZcEdJig.DragStatus.Cancel;
            }
            // Reached only if SamplerStatus gains a member not handled above; release builds fall
            // back to Normal.
            Debug.Assert(false, "New MGD SamplerStatus?");
            return ZcEdJig.DragStatus.Normal;
        }
        catch (System.Exception)
        {
            return ZcEdJig.DragStatus.Cancel;
        }
    }

    internal static unsafe DimDataArray* JigDimData(ZcMgJig* a, double dimScale)
    {
        try
        {
            // A null collection means no dynamic dimensions and is reported to native code as a
            // null pointer.
            DynamicDimensionDataCollection data = JigRootGet((JigGcRoot*)((byte*)a + 8L)).GetDynamicDimensionData(dimScale);
            if (data == null)
            {
                return null;
            }
            void* unmanaged = data.UnmanagedObject.ToPointer();
            *(int*)((byte*)a + 12L) = (int)unmanaged;
            return (DimDataArray*)unmanaged;
        }
        catch (System.Exception)
        {
            // A failure returns null, the same as having no data.
            return null;
        }
    }

    internal static unsafe int JigEntityWorldDraw(ZcMgJigEntity* a, ZcGiWorldDraw* pWd)
    {
        IntPtr worldDraw = new IntPtr((void*)pWd);
        // Wraps the native draw context in a managed WorldDraw and returns 1 when the jig's
        // WorldDraw returns true, 0 otherwise.
        return DrawJigRootGet((DrawJigGcRoot*)((byte*)a + 8L)).WorldDraw((EvnoTec.ZaldeLix.GraphicsInterface.WorldDraw)RXObject.Create(worldDraw, false)) ? 1 : 0;
    }

    internal static unsafe void JigEntityViewportDraw(ZcMgJigEntity* a, ZcGiViewportDraw* pVd)
    {
        IntPtr viewportDraw = new IntPtr((void*)pVd);
        // Wraps the native viewport context in a managed ViewportDraw; the jig's drawing result is
        // not used.
        DrawJigRootGet((DrawJigGcRoot*)((byte*)a + 8L)).ViewportDraw((EvnoTec.ZaldeLix.GraphicsInterface.ViewportDraw)RXObject.Create(viewportDraw, false));
    }

    internal static unsafe void DestroyJigEntity(ZcMgJigEntity* a)
    {
        // The jig entity is treated as a DrawJig root holder, whose root lies at the same 8-byte
        // offset.
        DestroyDrawJigRootHolder((DrawJigRootHolder*)a);
    }

    internal static unsafe ZcDbEntity* DrawJigEntity(ZcMgDrawJig* a)
    {
        // The native draw jig keeps, at byte offset 16, a pointer to its jig entity, and that
        // entity's root lies 8 bytes in. On first use the root is empty, so it is bound to this
        // jig. Later calls reuse it.
        if (DrawJigRootGet((DrawJigGcRoot*)(*(nint*)((byte*)a + 16L) + 8)) == null)
        {
            Jig jig = JigRootGet((JigGcRoot*)((byte*)a + 8L));
            // The cast to DrawJig throws if the stored jig is of another type.
            DrawJigRootAssign((DrawJigGcRoot*)(*(nint*)((byte*)a + 16L) + 8), (DrawJig)jig);
        }
        return (ZcDbEntity*)(*(nint*)((byte*)a + 16L));
    }

    internal static unsafe int DrawJigUpdate(ZcMgDrawJig* a)
    {
        // Reports 1 without calling into the managed jig.
        return 1;
    }

    internal static unsafe ZcDbEntity* EntityJigEntity(ZcMgEntityJig* a)
    {
        try
        {
            // The cast to EntityJig and the Entity read both happen inside the try, so a wrong
            // type gives null rather than an exception.
            Entity entity = ((EntityJig)JigRootGet((JigGcRoot*)((byte*)a + 8L))).Entity;
            if (entity == null)
            {
                return null;
            }
            return (ZcDbEntity*)entity.UnmanagedObject.ToPointer();
        }
        catch (System.Exception)
        {
            return null;
        }
    }

    internal static unsafe int EntityJigUpdate(ZcMgEntityJig* a)
    {
        ((EntityJig)JigRootGet((JigGcRoot*)((byte*)a + 8L))).Update();
        return 1;
    }

    internal static unsafe Jig GetJig(JigRootHolder* a)
    {
        // Holders keep their jig root 8 bytes in.
        return JigRootGet((JigGcRoot*)((byte*)a + 8L));
    }

    internal static unsafe void SetJig(JigRootHolder* a, Jig pRCW)
    {
        JigRootAssign((JigGcRoot*)((byte*)a + 8L), pRCW);
    }

    internal static unsafe DrawJig GetDrawJig(DrawJigRootHolder* a)
    {
        return DrawJigRootGet((DrawJigGcRoot*)((byte*)a + 8L));
    }

    internal static unsafe void SetDrawJig(DrawJigRootHolder* a, DrawJig pRCW)
    {
        DrawJigRootAssign((DrawJigGcRoot*)((byte*)a + 8L), pRCW);
    }

    /// <summary>
    /// Uses the same handle scheme as the editor root: allocated without a target, retargeted by
    /// Assign, released by Free.
    /// </summary>
    [global::System.Security.SecuritySafeCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe JigGcRoot* JigRootInit(JigGcRoot* a)
    {
        IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
        *(int*)a = (int)intPtr.ToPointer();
        return a;
    }

    /// <summary>
    /// Frees the jig handle and then sets the slot to 0.
    /// </summary>
    [global::System.Security.SecurityCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void JigRootFree(JigGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Free();
        *(int*)a = 0;
    }

    [global::System.Security.SecurityCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe JigGcRoot* JigRootAssign(JigGcRoot* a, Jig t)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Target = t;
        return a;
    }

    /// <summary>
    /// Casts the target to Jig; an empty root yields null.
    /// </summary>
    [global::System.Security.SecuritySafeCritical]
    internal static unsafe Jig JigRootGet(JigGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        return (Jig)gcHandle.Target;
    }

    /// <summary>
    /// Uses the same scheme for DrawJig roots. DrawJigEntity relies on such a root reading null
    /// until it is first bound.
    /// </summary>
    [global::System.Diagnostics.DebuggerStepThrough]
    [global::System.Security.SecuritySafeCritical]
    internal static unsafe DrawJigGcRoot* DrawJigRootInit(DrawJigGcRoot* a)
    {
        IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
        *(int*)a = (int)intPtr.ToPointer();
        return a;
    }

    [global::System.Security.SecurityCritical]
    [global::System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void DrawJigRootFree(DrawJigGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Free();
        *(int*)a = 0;
    }

    [global::System.Diagnostics.DebuggerStepThrough]
    [global::System.Security.SecurityCritical]
    internal static unsafe DrawJigGcRoot* DrawJigRootAssign(DrawJigGcRoot* a, DrawJig t)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        gcHandle.Target = t;
        return a;
    }

    /// <summary>
    /// Returns null until a DrawJig is assigned, which DrawJigEntity checks for.
    /// </summary>
    [global::System.Security.SecuritySafeCritical]
    internal static unsafe DrawJig DrawJigRootGet(DrawJigGcRoot* a)
    {
        IntPtr intPtr = new IntPtr(*(int*)a);
        GCHandle gcHandle = (GCHandle)intPtr;
        return (DrawJig)gcHandle.Target;
    }

    internal static unsafe ZcDbDimData** DimDataArrayAt(DimDataArray* a, int b)
    {
        // Each slot is a 4-byte dimension-data pointer. The length is read from offset 8, as in
        // the other arrays.
        return (ZcDbDimData**)(b * 4 + *(int*)a);
    }

    internal static unsafe int DimDataArrayLength(DimDataArray* a)
    {
        return *(int*)((byte*)a + 8L);
    }

    internal static void InitTripledValue7()
    {
        // Group 7 repeats the pattern: kdi from kdo, then kdq, kdl and kdr from kdu.
        kdi = kdo * 3d;
    }

    internal static void InitTripledStep7()
    {
        kdq = kdu * 3d;
    }

    internal static void InitFivefoldStep7()
    {
        kdl = kdu * 5d;
    }

    internal static void InitSevenfoldStep7()
    {
        kdr = kdu * 7d;
    }

    internal static void InitTripledValue8()
    {
        // Group 8 repeats the pattern: keo from keu, then kew, ker and kex from kfb.
        keo = keu * 3d;
    }

    internal static void InitTripledStep8()
    {
        kew = kfb * 3d;
    }

    internal static void InitFivefoldStep8()
    {
        ker = kfb * 5d;
    }

    internal static void InitSevenfoldStep8()
    {
        kex = kfb * 7d;
    }

    internal static void InitTripledValue9()
    {
        // Group 9: kfv from kgb, then kgd and kfy from kgh. For kgh = 2, kgd becomes 6 and kfy
        // becomes 10.
        kfv = kgb * 3d;
    }

    internal static void InitTripledStep9()
    {
        kgd = kgh * 3d;
    }

    internal static void InitFivefoldStep9()
    {
        kfy = kgh * 5d;
    }
}
