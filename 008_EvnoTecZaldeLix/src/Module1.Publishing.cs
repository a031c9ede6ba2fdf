/*
 * Supports publishing with native-memory helpers and the callbacks that feed publishing events to
 * managed code. The arrays hold 4-byte elements and share one layout: the buffer pointer at offset
 * 0, the capacity at 4, the count at 8 and the grow step at 12, with pointers kept in 32-bit int
 * slots. Each reactor callback checks an event bit in the word at offset 8. When the bit is set,
 * it reads the Publisher through the GCHandle stored at offset 12 and raises the matching event
 * with wrappers built from the native info struct. PublisherRootInit and PublisherRootAssign must
 * run before any callback, and PublisherRootFree must run last. Each Initialize method sets a
 * static to 3, 5 or 7 times another static, so that source must already hold its value.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using std;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.PlottingServices;
using EvnoTec.ZaldeLix.Publishing;
using EvnoTec.ZaldeLix.Runtime;

internal partial class Module1
{
    /// <summary>
    /// Makes a a copy of b. a takes b's capacity, count and grow step but gets its own buffer. For
    /// example, if b has capacity 8 and count 3, a gets an 8-slot (32-byte) buffer and 12 bytes are
    /// copied into it.
    /// </summary>
    [SpecialName]
    internal static unsafe NavigationKeyArray* NavigationKeyArrayInit(NavigationKeyArray* a, NavigationKeyArray* b)
    {
        *(int*)a = 0;
        *(int*)((nint)a + 4) = *(int*)((nint)b + 4);
        *(int*)((nint)a + 8) = *(int*)((nint)b + 8);
        *(int*)((nint)a + 12) = *(int*)((nint)b + 12);
        // An empty source gives a capacity 0, so no buffer is allocated. For example, b with
        // capacity 8 and count 0 yields a with a null buffer and capacity 0.
        if (*(int*)((nint)a + 8) <= 0)
        {
            *(int*)((nint)a + 4) = 0;
        }
        // The elements are copied only if allocation succeeded. When NavigationKeyArrayAllocate fails it has zeroed
        // capacity and count, so the copy becomes an empty array instead of one pointing at
        // nothing.
        if (*(int*)((nint)a + 4) > 0 && NavigationKeyArrayAllocate(a))
        {
            uint e = (uint)(*(int*)((nint)a + 8));
            int* h;
            uint l;
            int* n = (int*)*(int*)b;
            l = (uint)(*(int*)((nint)a + 4));
            h = (int*)*(int*)a;
            if (e > 0u)
            {
                // memcpy_s takes the destination room as capacity*4 bytes and copies count*4
                // bytes. The count never exceeds the capacity taken from b.
                memcpy_s((void*)h, l << 2, (void*)n, e << 2);
            }
        }
        return a;
    }

    /// <summary>
    /// Starts an empty array with the given capacity and grow step. A buffer is allocated only when
    /// the capacity is positive, so capacity 0 leaves the pointer null. The result of
    /// NavigationKeyArrayAllocate is not checked here; on failure, the array ends with capacity 0.
    /// </summary>
    internal static unsafe NavigationKeyArray* NavigationKeyArrayInit(NavigationKeyArray* a, int initPhysicalLength, int initGrowLength)
    {
        *(int*)a = 0;
        *(int*)((nint)a + 4) = initPhysicalLength;
        *(int*)((nint)a + 8) = 0;
        *(int*)((nint)a + 12) = initGrowLength;
        if (initPhysicalLength > 0)
        {
            NavigationKeyArrayAllocate(a);
        }
        return a;
    }

    internal static unsafe void NavigationKeyArrayDestroy(NavigationKeyArray* a)
    {
        // Frees the buffer; NavigationKeyArrayFreeBuffer ignores a null pointer, so an array that never allocated is also
        // released without error.
        NavigationKeyArrayFreeBuffer(a, (int*)*(int*)a, (uint)(*(int*)((nint)a + 4)));
    }

    /// <summary>
    /// Copies b's elements into a and reuses a's buffer when it is large enough. The guard against
    /// a == b matters because the reallocation path would otherwise free the buffer it is about to
    /// read from.
    /// </summary>
    internal static unsafe NavigationKeyArray* NavigationKeyArrayAssign(NavigationKeyArray* a, NavigationKeyArray* b)
    {
        if ((nint)a != (nint)b)
        {
            uint e;
            int h;
            uint l;
            int n;
            int o = *(int*)((nint)b + 8);
            // An empty source only sets a's count to zero. a keeps its buffer and capacity for
            // later reuse.
            if (o <= 0)
            {
                *(int*)((nint)a + 8) = 0;
            }
            else
            {
                n = *(int*)((nint)a + 4);
                // a is reallocated only when its capacity is below b's count, and the new capacity
                // equals b's count exactly, not b's capacity. For example, if a has capacity 2 and
                // b has count 5, a's old buffer is freed and a 5-slot buffer is allocated.
                if (n < o)
                {
                    l = (uint)(*(int*)a);
                    if (l != 0u)
                    {
                        NavigationKeyArrayFreeBuffer(a, (int*)l, (uint)n);
                        *(int*)a = 0;
                    }
                    *(int*)((nint)a + 4) = *(int*)((nint)b + 8);
                    // If allocation fails, NavigationKeyArrayAllocate has already reset capacity and count to zero, so
                    // the target is left empty and valid.
                    if (!NavigationKeyArrayAllocate(a))
                    {
                        return a;
                    }
                }
                // When a's buffer is large enough, it is kept, a's count becomes b's count and
                // that many 4-byte elements are copied over. Old elements beyond the new count
                // remain in memory but are no longer counted.
                h = *(int*)((nint)b + 8);
                *(int*)((nint)a + 8) = h;
                e = (uint)h;
                int* p;
                uint r;
                int* s = (int*)*(int*)b;
                r = (uint)(*(int*)((nint)a + 4));
                p = (int*)*(int*)a;
                if (e > 0u)
                {
                    memcpy_s((void*)p, r << 2, (void*)s, e << 2);
                }
            }
        }
        return a;
    }

    /// <summary>
    /// Returns the address of slot b as the buffer address plus b*4. The index is not checked, so
    /// the caller must keep b within the buffer's capacity.
    /// </summary>
    internal static unsafe int* NavigationKeyArrayAt(NavigationKeyArray* a, int b)
    {
        return (int*)(b * 4 + *(int*)a);
    }

    /// <summary>
    /// Appends by inserting at an index equal to the current count, which places the value after
    /// the last element.
    /// </summary>
    internal static unsafe int NavigationKeyArrayAppend(NavigationKeyArray* a, int* value)
    {
        NavigationKeyArrayInsertAt(a, *(int*)((nint)a + 8), value);
        // Returns the index of the element just stored. This assumes NavigationKeyArrayInsertAt raised the count by one.
        return *(int*)((nint)a + 8) - 1;
    }

    /// <summary>
    /// Returns the count of stored elements, not the capacity.
    /// </summary>
    internal static unsafe int NavigationKeyArrayLength(NavigationKeyArray* a)
    {
        return *(int*)((nint)a + 8);
    }

    /// <summary>
    /// Starts an empty array of node pointers in the same way as NavigationKeyArrayInit. Each slot
    /// is 4 bytes, and a buffer exists only if initPhysicalLength is positive.
    /// </summary>
    internal static unsafe NavTreeNodeArray* NavTreeNodeArrayInit(NavTreeNodeArray* a, int initPhysicalLength, int initGrowLength)
    {
        *(int*)a = 0;
        *(int*)((nint)a + 4) = initPhysicalLength;
        *(int*)((nint)a + 8) = 0;
        *(int*)((nint)a + 12) = initGrowLength;
        if (initPhysicalLength > 0)
        {
            NavTreeNodeArrayAllocate(a);
        }
        return a;
    }

    internal static unsafe void NavTreeNodeArrayDestroy(NavTreeNodeArray* a)
    {
        // Releases the pointer buffer only. The nodes the slots point to are not freed here.
        NavTreeNodeArrayFreeBuffer(a, (Zc3dDwfNavTreeNode**)*(int*)a, (uint)(*(int*)((nint)a + 4)));
    }

    /// <summary>
    /// Returns the address of slot b as the buffer address plus b*4, with no bounds check.
    /// NavTreeNodeArrayAtConst computes the same address.
    /// </summary>
    internal static unsafe Zc3dDwfNavTreeNode** NavTreeNodeArrayAt(NavTreeNodeArray* a, int b)
    {
        return (Zc3dDwfNavTreeNode**)(b * 4 + *(int*)a);
    }

    internal static unsafe Zc3dDwfNavTreeNode** NavTreeNodeArrayAtConst(NavTreeNodeArray* a, int b)
    {
        return (Zc3dDwfNavTreeNode**)(b * 4 + *(int*)a);
    }

    /// <summary>
    /// Appends at index count and returns the new last index. For example, with count 3 the value
    /// goes to slot 3 and the method returns 3, assuming the insert raised the count to 4.
    /// </summary>
    internal static unsafe int NavTreeNodeArrayAppend(NavTreeNodeArray* a, Zc3dDwfNavTreeNode** value)
    {
        NavTreeNodeArrayInsertAt(a, *(int*)((nint)a + 8), value);
        return *(int*)((nint)a + 8) - 1;
    }

    /// <summary>
    /// Removes one element by shifting the later elements down one slot, then reducing the count.
    /// Out-of-range indexes and empty arrays leave the array unchanged.
    /// </summary>
    internal static unsafe NavTreeNodeArray* NavTreeNodeArrayRemoveAt(NavTreeNodeArray* a, int index)
    {
        int b = *(int*)((nint)a + 8);
        // Nothing can be removed from an empty array, so it is returned as is.
        if ((byte)(b == 0 ? 1 : 0) == 0)
        {
            int e;
            uint h;
            int l;
            // An index is valid only when 0 <= index < count; capacity does not matter.
            if (index >= 0 && index < b)
            {
                l = 1;
            }
            else
            {
                l = 0;
            }
            if ((byte)l != 0)
            {
                // Removing the last element needs no shift; only the count drops.
                if (index < b - 1)
                {
                    // For example, with count 5 and index 1, h = 3, so slots 2..4 move to 1..3 and
                    // the count becomes 4.
                    h = (uint)(b - index - 1);
                    e = index * 4 + *(int*)a;
                    Zc3dDwfNavTreeNode** n;
                    uint o;
                    Zc3dDwfNavTreeNode** p = (Zc3dDwfNavTreeNode**)(e+4);
                    // The room available at the destination runs from index to the end of the
                    // buffer, (capacity - index) slots. memmove_s is used because the source and
                    // destination ranges overlap.
                    o = (uint)(*(int*)((nint)a + 4) - index);
                    n = (Zc3dDwfNavTreeNode**)e;
                    if (h > 0u)
                    {
                        memmove_s((void*)n, o << 2, (void*)p, h << 2);
                    }
                }
                *(int*)((nint)a + 8) = *(int*)((nint)a + 8) + -1;
                return a;
            }
        }
        return a;
    }

    internal static unsafe int NavTreeNodeArrayLength(NavTreeNodeArray* a)
    {
        return *(int*)((nint)a + 8);
    }

    /// <summary>
    /// Copies nCount 4-byte elements into a buffer with room for nBufLen elements, converting both
    /// to bytes by shifting left by 2. When bSameBuffer is set, memmove_s is used because the
    /// ranges may overlap; otherwise memcpy_s is used.
    /// </summary>
    internal static unsafe void NavigationKeyArrayCopyElements(int* pDest, uint nBufLen, int* pSource, uint nCount, [MarshalAs(UnmanagedType.U1)] bool bMove, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        if (nCount > 0u)
        {
            if (bSameBuffer)
            {
                memmove_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
            }
            else
            {
                memcpy_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
            }
        }
    }

    /// <summary>
    /// Same copy as NavigationKeyArrayCopyElements, applied to 4-byte node-pointer slots.
    /// </summary>
    internal static unsafe void NavTreeNodeArrayCopyElements(Zc3dDwfNavTreeNode** pDest, uint nBufLen, Zc3dDwfNavTreeNode** pSource, uint nCount, [MarshalAs(UnmanagedType.U1)] bool bMove, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        if (nCount > 0u)
        {
            if (bSameBuffer)
            {
                memmove_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
            }
            else
            {
                memcpy_s((void*)pDest, nBufLen << 2, (void*)pSource, nCount << 2);
            }
        }
    }

    /// <summary>
    /// Allocates a buffer of capacity*4 bytes and stores it at offset 0. If allocation fails, the
    /// array is left empty (capacity and count zero) and false is returned, so callers can stop
    /// before copying.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NavigationKeyArrayAllocate(NavigationKeyArray* a)
    {
        void* b;
        uint e = (uint)(*(int*)((nint)a + 4));
        uint h;
        // Sizes up to 1073741823 slots shift left by 2 without overflowing a uint; for example, 10
        // slots ask for 40 bytes. Larger sizes request uint.MaxValue bytes.
        if (e <= 1073741823u)
        {
            h = e << 2;
        }
        else
        {
            h = uint.MaxValue;
        }
        // The result is stored even when it is null. The failure branch below then zeroes capacity
        // and count, so the null buffer matches an empty array.
        b = NewArray((uint)h);
        *(int*)a = (int)b;
        if (b == null)
        {
            *(int*)((nint)a + 4) = 0;
            *(int*)((nint)a + 8) = 0;
            return false;
        }
        return true;
    }

    /// <summary>
    /// Deletes pBuf when it is not null and returns true in either case. The array's own fields are
    /// not changed; callers reset them themselves.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NavigationKeyArrayFreeBuffer(NavigationKeyArray* a, int* pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    /// <summary>
    /// Empty means count zero, even when a buffer is allocated.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NavTreeNodeArrayIsEmpty(NavTreeNodeArray* a)
    {
        return (byte)(*(int*)((nint)a + 8) == 0 ? 1 : 0) != 0;
    }

    /// <summary>
    /// Allocates capacity*4 bytes for the node-pointer slots. On failure it zeroes capacity and
    /// count and returns false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NavTreeNodeArrayAllocate(NavTreeNodeArray* a)
    {
        void* b;
        uint e = (uint)(*(int*)((nint)a + 4));
        uint h;
        // The same overflow clamp as NavigationKeyArrayAllocate: a count whose size times 4 would exceed a uint requests
        // uint.MaxValue bytes.
        if (e <= 1073741823u)
        {
            h = e << 2;
        }
        else
        {
            h = uint.MaxValue;
        }
        b = NewArray((uint)h);
        *(int*)a = (int)b;
        if (b == null)
        {
            *(int*)((nint)a + 4) = 0;
            *(int*)((nint)a + 8) = 0;
            return false;
        }
        return true;
    }

    /// <summary>
    /// Deletes only the slot buffer, and only when it is not null. Returns true in either case.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NavTreeNodeArrayFreeBuffer(NavTreeNodeArray* a, Zc3dDwfNavTreeNode** pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    /// <summary>
    /// True only for 0 &lt;= b &lt; count; a slot that is inside the capacity but beyond the count
    /// is not valid.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NavTreeNodeArrayIsValidIndex(NavTreeNodeArray* a, int b)
    {
        int e;
        if (b >= 0 && b < *(int*)((nint)a + 8))
        {
            e = 1;
        }
        else
        {
            e = 0;
        }
        return (byte)e != 0;
    }

    /// <summary>
    /// Changes the capacity to b by moving the elements into a newly sized buffer. A negative b, or
    /// a b equal to the current capacity, leaves the array unchanged.
    /// </summary>
    internal static unsafe NavigationKeyArray* NavigationKeyArraySetPhysicalLength(NavigationKeyArray* a, int b)
    {
        uint e;
        int* h;
        int l = *(int*)((nint)a + 4);
        if (b != l && b >= 0)
        {
            h = (int*)*(int*)a;
            int* n;
            uint o;
            uint p = (uint)l;
            *(int*)((nint)a + 4) = b;
            *(int*)a = 0;
            // Shrinking below the count truncates. For example, capacity 8 and count 6 resized to
            // 4 gives count 4, a 16-byte buffer and 4 copied elements.
            if (b < *(int*)((nint)a + 8))
            {
                *(int*)((nint)a + 8) = b;
            }
            // With b == 0, or when allocation fails, no elements are copied. The old buffer is
            // still freed below, so the array ends with no elements.
            if (b != 0 && NavigationKeyArrayAllocate(a))
            {
                e = (uint)(*(int*)((nint)a + 8));
                o = (uint)(*(int*)((nint)a + 4));
                n = (int*)*(int*)a;
                if (e > 0u)
                {
                    memcpy_s((void*)n, o << 2, (void*)h, e << 2);
                }
            }
            // The old buffer was detached before allocation, so freeing it here is the only place
            // it is released.
            NavigationKeyArrayFreeBuffer(a, h, p);
            return a;
        }
        return a;
    }

    /// <summary>
    /// Resizes the node-pointer array as NavigationKeyArraySetPhysicalLength does. For example,
    /// capacity 4 and count 4 resized to 10 keeps all four pointers in a new 40-byte buffer.
    /// </summary>
    internal static unsafe NavTreeNodeArray* NavTreeNodeArraySetPhysicalLength(NavTreeNodeArray* a, int b)
    {
        uint e;
        Zc3dDwfNavTreeNode** h;
        int l = *(int*)((nint)a + 4);
        if (b != l && b >= 0)
        {
            h = (Zc3dDwfNavTreeNode**)*(int*)a;
            Zc3dDwfNavTreeNode** n;
            uint o;
            uint p = (uint)l;
            *(int*)((nint)a + 4) = b;
            *(int*)a = 0;
            if (b < *(int*)((nint)a + 8))
            {
                *(int*)((nint)a + 8) = b;
            }
            // Same as NavigationKeyArraySetPhysicalLength: the elements are copied only into a successfully allocated non-empty
            // buffer, and the old buffer is freed afterwards regardless.
            if (b != 0 && NavTreeNodeArrayAllocate(a))
            {
                e = (uint)(*(int*)((nint)a + 8));
                o = (uint)(*(int*)((nint)a + 4));
                n = (Zc3dDwfNavTreeNode**)*(int*)a;
                if (e > 0u)
                {
                    memcpy_s((void*)n, o << 2, (void*)h, e << 2);
                }
            }
            NavTreeNodeArrayFreeBuffer(a, h, p);
            return a;
        }
        return a;
    }

    internal static unsafe void RegisterStaticObjectCleanup28()
    {
        // Registers StaticObjectCleanup28 to run at process or domain exit.
        _atexit_m((delegate*<void>)(&StaticObjectCleanup28));
    }

    /// <summary>
    /// mut is fixed at three times muz at the moment this runs, so muz must be set first.
    /// </summary>
    internal static void InitializeMut()
    {
        mut = muz * 3.0;
    }

    /// <summary>
    /// mvb, muw and mvc are 3, 5 and 7 times mvf. For example, mvf 2.0 gives 6.0, 10.0 and 14.0.
    /// Each value is computed once and does not follow later changes to mvf.
    /// </summary>
    internal static void InitializeMvb()
    {
        mvb = mvf * 3.0;
    }

    internal static void InitializeMuw()
    {
        muw = mvf * 5.0;
    }

    internal static void InitializeMvc()
    {
        mvc = mvf * 7.0;
    }

    /// <summary>
    /// Makes a copy of a node-pointer array, as the NavigationKeyArray copy does. Only the pointer
    /// values are copied, so both arrays then refer to the same nodes.
    /// </summary>
    [SpecialName]
    internal static unsafe NavTreeNodeArray* NavTreeNodeArrayInit(NavTreeNodeArray* a, NavTreeNodeArray* b)
    {
        *(int*)a = 0;
        *(int*)((nint)a + 4) = *(int*)((nint)b + 4);
        *(int*)((nint)a + 8) = *(int*)((nint)b + 8);
        *(int*)((nint)a + 12) = *(int*)((nint)b + 12);
        if (*(int*)((nint)a + 8) <= 0)
        {
            *(int*)((nint)a + 4) = 0;
        }
        if (*(int*)((nint)a + 4) > 0 && NavTreeNodeArrayAllocate(a))
        {
            uint e = (uint)(*(int*)((nint)a + 8));
            Zc3dDwfNavTreeNode** h;
            uint l;
            Zc3dDwfNavTreeNode** n = (Zc3dDwfNavTreeNode**)*(int*)b;
            l = (uint)(*(int*)((nint)a + 4));
            h = (Zc3dDwfNavTreeNode**)*(int*)a;
            if (e > 0u)
            {
                memcpy_s((void*)h, l << 2, (void*)n, e << 2);
            }
        }
        return a;
    }

    /// <summary>
    /// Registers StaticObjectCleanup29 with _atexit_m, in the same way as the cleanup registrations
    /// for the other numbers.
    /// </summary>
    internal static unsafe void RegisterStaticObjectCleanup29()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup29));
    }

    /// <summary>
    /// mvz is three times mwf, and mwh, mwc and mwi are 3, 5 and 7 times mwl. Each source must be
    /// set before its method runs.
    /// </summary>
    internal static void InitializeMvz()
    {
        mvz = mwf * 3.0;
    }

    internal static void InitializeMwh()
    {
        mwh = mwl * 3.0;
    }

    internal static void InitializeMwc()
    {
        mwc = mwl * 5.0;
    }

    internal static void InitializeMwi()
    {
        mwi = mwl * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup30()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup30));
    }

    /// <summary>
    /// mxf is three times mxl, and mxn, mxi and mxo are 3, 5 and 7 times mxr, fixed when each
    /// method runs.
    /// </summary>
    internal static void InitializeMxf()
    {
        mxf = mxl * 3.0;
    }

    internal static void InitializeMxn()
    {
        mxn = mxr * 3.0;
    }

    internal static void InitializeMxi()
    {
        mxi = mxr * 5.0;
    }

    internal static void InitializeMxo()
    {
        mxo = mxr * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup31()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup31));
    }

    /// <summary>
    /// myl is three times myr, and myt, myo and myu are 3, 5 and 7 times myx.
    /// </summary>
    internal static void InitializeMyl()
    {
        myl = myr * 3.0;
    }

    internal static void InitializeMyt()
    {
        myt = myx * 3.0;
    }

    internal static void InitializeMyo()
    {
        myo = myx * 5.0;
    }

    internal static void InitializeMyu()
    {
        myu = myx * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup32()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup32));
    }

    /// <summary>
    /// mzr is three times mzx, and mzz, mzu and naa are 3, 5 and 7 times nad.
    /// </summary>
    internal static void InitializeMzr()
    {
        mzr = mzx * 3.0;
    }

    internal static void InitializeMzz()
    {
        mzz = nad * 3.0;
    }

    internal static void InitializeMzu()
    {
        mzu = nad * 5.0;
    }

    internal static void InitializeNaa()
    {
        naa = nad * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup33()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup33));
    }

    /// <summary>
    /// nax is three times nbd, and nbf, nba and nbg are 3, 5 and 7 times nbj.
    /// </summary>
    internal static void InitializeNax()
    {
        nax = nbd * 3.0;
    }

    internal static void InitializeNbf()
    {
        nbf = nbj * 3.0;
    }

    internal static void InitializeNba()
    {
        nba = nbj * 5.0;
    }

    internal static void InitializeNbg()
    {
        nbg = nbj * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup34()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup34));
    }

    /// <summary>
    /// ncd is three times ncj, and ncl, ncg and ncm are 3, 5 and 7 times ncp.
    /// </summary>
    internal static void InitializeNcd()
    {
        ncd = ncj * 3.0;
    }

    internal static void InitializeNcl()
    {
        ncl = ncp * 3.0;
    }

    internal static void InitializeNcg()
    {
        ncg = ncp * 5.0;
    }

    internal static void InitializeNcm()
    {
        ncm = ncp * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup35()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup35));
    }

    /// <summary>
    /// Copies a null-terminated UTF-16 string into a new buffer, storing the buffer at offset 4 and
    /// the length without the terminator at offset 8. A null or empty pwsz writes nothing, so both
    /// fields keep whatever they held before.
    /// </summary>
    internal static unsafe void DmmWideStringInit(ZcDMMWideString* a, char* pwsz)
    {
        if (pwsz != null)
        {
            uint b;
            char* e = pwsz;
            // Walks 2-byte units until the zero terminator. For "abc" the pointer advances three
            // times, and the byte difference 6 shifted right by 1 gives b = 3.
            if (*(short*)pwsz != 0)
            {
                do
                {
                    e = (char*)((nint)e + 2);
                }
                while (*(short*)e != 0);
            }
            b = (uint)(int)((nint)e - (nint)pwsz >> 1);
            if (b > 0u)
            {
                *(int*)((nint)a + 8) = (int)b;
                void* h;
                uint l = b + 1u;
                uint n;
                // The byte count (b+1)*2 fits in a uint up to 2147483647 chars; beyond that,
                // uint.MaxValue is requested. For "abc" this allocates 8 bytes.
                if (l <= 2147483647u)
                {
                    n = l << 1;
                }
                else
                {
                    n = uint.MaxValue;
                }
                h = NewArray((uint)n);
                *(int*)((nint)a + 4) = (int)h;
                // Copies b*2+2 bytes, so the terminator is copied too; for "abc" that is 8 bytes.
                memmove(h, pwsz, (b << 1) + 2);
            }
        }
    }

    /// <summary>
    /// An empty node has number 0 and a null name pointer.
    /// </summary>
    internal static unsafe ZcDMMNode* DmmNodeInit(ZcDMMNode* a)
    {
        *(int*)a = 0;
        *(int*)((nint)a + 4) = 0;
        return a;
    }

    /// <summary>
    /// Stores number at offset 0 and a private copy of name at offset 4. DmmNodeDestroy frees that
    /// copy.
    /// </summary>
    internal static unsafe ZcDMMNode* DmmNodeInit(ZcDMMNode* a, int number, char* name)
    {
        *(int*)a = number;
        // A null name stores a null pointer, not an empty string, so callers of DmmNodeName must handle
        // null.
        if (0 != (nint)name)
        {
            char* b = name;
            if (*(short*)name != 0)
            {
                do
                {
                    b = (char*)((nint)b + 2);
                }
                while (*(short*)b != 0);
            }
            // e counts the characters including the terminator. For "ab", e = 3, so 6 bytes are
            // allocated and wcscpy_s is told the buffer holds 3 chars.
            uint e = (uint)(int)(((nint)b - (nint)name >> 1) + 1);
            uint l;
            if (e <= 2147483647u)
            {
                l = e << 1;
            }
            else
            {
                l = uint.MaxValue;
            }
            void* h = NewArray((uint)l);
            *(int*)((nint)a + 4) = (int)h;
            wcscpy_s((char*)h, e, name);
        }
        else
        {
            *(int*)((nint)a + 4) = 0;
        }
        return a;
    }

    /// <summary>
    /// Deletes the name copy when there is one. The pointer at offset 4 is left as it was, so the
    /// node must not be used after this.
    /// </summary>
    internal static unsafe void DmmNodeDestroy(ZcDMMNode* a)
    {
        uint b = (uint)(*(int*)((nint)a + 4));
        if (0u != b)
        {
            DeleteArray((void*)b);
        }
    }

    internal static unsafe int DmmNodeNumber(ZcDMMNode* a)
    {
        return *(int*)a;
    }

    internal static unsafe char* DmmNodeName(ZcDMMNode* a)
    {
        return (char*)*(int*)((nint)a + 4);
    }

    /// <summary>
    /// Treats a as a property array and appends property at index count (offset 8). A null property
    /// adds nothing.
    /// </summary>
    internal static unsafe void EPlotPropertiesAddProperty(ZcDMMEPlotProperties* a, ZcDMMEPlotProperty* property)
    {
        if (0 != (nint)property)
        {
            EPlotPropertyArrayInsertAt((EPlotPropertyArray*)a, *(int*)((nint)a + 8), property);
        }
    }

    /// <summary>
    /// ndj is three times ndp, and ndr, ndm and nds are 3, 5 and 7 times ndv.
    /// </summary>
    internal static void InitializeNdj()
    {
        ndj = ndp * 3.0;
    }

    internal static void InitializeNdr()
    {
        ndr = ndv * 3.0;
    }

    internal static void InitializeNdm()
    {
        ndm = ndv * 5.0;
    }

    internal static void InitializeNds()
    {
        nds = ndv * 7.0;
    }

    /// <summary>
    /// Copies b's object ids into a using the same rules as NavigationKeyArrayAssign. An empty
    /// source only clears a's count, and a's buffer is reused when its capacity covers b's count.
    /// </summary>
    internal static unsafe NativeObjectIdArray* ObjectIdArrayAssign(NativeObjectIdArray* a, NativeObjectIdArray* b)
    {
        // Self-assignment guard, the same as NavigationKeyArrayAssign, so the source buffer is not freed before it is
        // read.
        if ((nint)a != (nint)b)
        {
            uint e;
            int h;
            uint l;
            int n;
            int o = *(int*)((nint)b + 8);
            if (o <= 0)
            {
                *(int*)((nint)a + 8) = 0;
            }
            else
            {
                n = *(int*)((nint)a + 4);
                // Reallocation sets a's capacity to exactly b's count. For example, a with
                // capacity 3 receiving 7 ids gets a new 7-slot, 28-byte buffer.
                if (n < o)
                {
                    l = (uint)(*(int*)a);
                    if (l != 0u)
                    {
                        NativeObjectIdArrayFreeBuffer(a, (ZcDbObjectId*)l, (uint)n);
                        *(int*)a = 0;
                    }
                    *(int*)((nint)a + 4) = *(int*)((nint)b + 8);
                    if (!NativeObjectIdArrayAllocate(a))
                    {
                        return a;
                    }
                }
                h = *(int*)((nint)b + 8);
                *(int*)((nint)a + 8) = h;
                e = (uint)h;
                ZcDbObjectId* p;
                uint r;
                ZcDbObjectId* s = (ZcDbObjectId*)*(int*)b;
                r = (uint)(*(int*)((nint)a + 4));
                p = (ZcDbObjectId*)*(int*)a;
                if (e > 0u)
                {
                    memcpy_s((void*)p, r << 2, (void*)s, e << 2);
                }
            }
        }
        return a;
    }

    internal static unsafe void RegisterStaticObjectCleanup36()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup36));
    }

    /// <summary>
    /// The publish reactors' notifications. A reactor keeps its event bits at 8 and its Publisher
    /// handle at 12; a notice whose bit is not set is not raised.
    /// </summary>
    internal static unsafe void PublishReactorAboutToBeginBackgroundPublishing(ZcPublishReactor* a, ZcPublishBeforeJobInfo* pInfo)
    {
        // Bit 0 gates this notice. The DSD data pointer is wrapped, and the info struct itself is
        // passed through as an IntPtr.
        if (PublishReactorFlag(a, 1 << 0))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireAboutToBeginBackgroundPublishing(new AboutToBeginBackgroundPublishingEventArgs(new DsdData((IntPtr)pInfo->dsdData, false), (IntPtr)pInfo, pInfo->jobWillPublishInBackground));
    }

    internal static unsafe void PublishReactorAboutToBeginPublishing(ZcPublishReactor* a, ZcPublishBeginJobInfo* pInfo)
    {
        // Bit 1 gates this notice. It also wraps the job's plot logger and passes on whether the
        // job runs in the background.
        if (PublishReactorFlag(a, 1 << 1))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireAboutToBeginPublishing(new AboutToBeginPublishingEventArgs(new DsdData((IntPtr)pInfo->dsdData, false), (IntPtr)pInfo, new PlotLogger((IntPtr)pInfo->plotLogger, false), pInfo->jobWillPublishInBackground));
    }

    internal static unsafe void PublishReactorBeginPublishingSheet(ZcPublishReactor* a, ZcPublishSheetInfo* pInfo)
    {
        // Bit 2 gates this notice. The unique id is copied into a managed string, so handlers do
        // not hold the native buffer.
        if (PublishReactorFlag(a, 1 << 2))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireBeginPublishingSheet(new BeginPublishingSheetEventArgs(new PlotLogger((IntPtr)pInfo->plotLogger, false), new DsdEntry((IntPtr)pInfo->dsdEntry, false), new string(pInfo->uniqueId)));
    }

    internal static unsafe void PublishReactorBeginAggregation(ZcPublishReactor* a, ZcPublishAggregationInfo* pInfo)
    {
        // Bit 3 gates this notice. The DWF password and file name are copied into managed strings.
        if (PublishReactorFlag(a, 1 << 3))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireBeginAggregation(new BeginAggregationEventArgs((IntPtr)pInfo, new string(pInfo->dwfPassword), new string(pInfo->dwfFileName), new PlotLogger((IntPtr)pInfo->plotLogger, false)));
    }

    internal static unsafe void PublishReactorAboutToEndPublishing(ZcPublishReactor* a, ZcPublishReactorInfo* pInfo)
    {
        // Bits 4 to 7 gate the end, move-file, end-publish and cancel or failure notices, and all
        // four build their arguments with PublishArgs.
        if (PublishReactorFlag(a, 1 << 4))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireAboutToEndPublishing(PublishArgs(pInfo));
    }

    internal static unsafe void PublishReactorAboutToMoveFile(ZcPublishReactor* a, ZcPublishReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 5))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireAboutToMoveFile(PublishArgs(pInfo));
    }

    internal static unsafe void PublishReactorEndPublish(ZcPublishReactor* a, ZcPublishReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 6))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireEndPublish(PublishArgs(pInfo));
    }

    internal static unsafe void PublishReactorCancelledOrFailedPublishing(ZcPublishReactor* a, ZcPublishReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 7))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireCancelledOrFailedPublishing(PublishArgs(pInfo));
    }

    /// <summary>
    /// Tests one bit of the flag word at offset 8. For example, flags 5 (binary 101) with flag
    /// 1&lt;&lt;2 = 4 gives 5 &amp; 4 = 4, so the result is true.
    /// </summary>
    private static unsafe bool PublishReactorFlag(void* reactor, int flag) => (*(int*)((nint)reactor + 8) & flag) != 0;

    /// <summary>
    /// Copies the password, final file name and temporary file name into managed strings and adds
    /// the multi-sheet flag.
    /// </summary>
    private static unsafe PublishEventArgs PublishArgs(ZcPublishReactorInfo* pInfo) =>
        new PublishEventArgs(new string(pInfo->dwfPassword), new string(pInfo->dwfFileName), pInfo->isMultiSheetDwf, new string(pInfo->tempDwfFileName));

    /// <summary>
    /// The native rotation, paper unit and plot type integers are cast straight to the managed
    /// enums. The database pointer is wrapped through RXObject.Create, and the layout id's raw m_id
    /// becomes an ObjectId.
    /// </summary>
    private static unsafe PublishSheetEventArgs SheetArgs(ZcDMMSheetReactorInfo* pInfo) =>
        new PublishSheetEventArgs((IntPtr)pInfo, (PlotRotation)pInfo->plotRotation, (PlotPaperUnit)pInfo->plotPaperUnit, new PlotLogger((IntPtr)pInfo->plotLogger, false),
            (PlotType)pInfo->plotType, (Database)RXObject.Create((IntPtr)pInfo->database, false), new ObjectId(new IntPtr(pInfo->plotLayoutId.m_id)));

    /// <summary>
    /// Wraps the entity and plot logger, copies the unique entity id into a managed string and
    /// turns the effective block layer id's raw m_id into an ObjectId.
    /// </summary>
    private static unsafe PublishEntityEventArgs EntityArgs(ZcDMMEntityReactorInfo* pInfo) =>
        new PublishEntityEventArgs((IntPtr)pInfo, (Entity)RXObject.Create((IntPtr)pInfo->entity, false), new PlotLogger((IntPtr)pInfo->plotLogger, false),
            pInfo->isCancelled, new string(pInfo->uniqueEntityId), new ObjectId(new IntPtr(pInfo->effectiveBlockLayerId.m_id)));

    /// <summary>
    /// The metadata reactor uses the same flag word at 8 and handle at 12 with its own bit order: 0
    /// begin sheet, 1 begin entity, 2 end entity, 3 end sheet.
    /// </summary>
    internal static unsafe void DmmReactorBeginSheet(ZcDMMReactor* a, ZcDMMSheetReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 0))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireBeginSheet(SheetArgs(pInfo));
    }

    internal static unsafe void DmmReactorBeginEntity(ZcDMMReactor* a, ZcDMMEntityReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 1))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireBeginEntity(EntityArgs(pInfo));
    }

    internal static unsafe void DmmReactorEndEntity(ZcDMMReactor* a, ZcDMMEntityReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 2))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireEndEntity(EntityArgs(pInfo));
    }

    internal static unsafe void DmmReactorEndSheet(ZcDMMReactor* a, ZcDMMSheetReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 3))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireEndSheet(SheetArgs(pInfo));
    }

    /// <summary>
    /// Bit 0 gates the options-dialog notice. The IUnknown slot pointer is passed on as is.
    /// </summary>
    internal static unsafe void PublishUIReactorInitPublishOptionsDialog(ZcPublishUIReactor* a, IUnknown** pUnk, ZcPublishUIReactorInfo* pInfo)
    {
        if (PublishReactorFlag(a, 1 << 0))
            PublisherRootGet((PublisherGcRoot*)((nint)a + 12)).FireInitPublishOptionsDialog(new PublishUIEventArgs(pUnk, new DsdData((IntPtr)pInfo->dsdData, false), (IntPtr)pInfo, pInfo->jobWillPublishInBackground));
    }

    internal static unsafe void vnf(ZcPublishUIReactor* a, IUnknown** pUnk, ZcPublishUIReactorInfo* pInfo)
    {
    }

    internal static unsafe void vng(ZcPublishUIReactor* a, char* lpszRegRoot, [MarshalAs(UnmanagedType.U1)] bool bIsReadRegistry)
    {
    }

    internal static unsafe void vnh(ZcPublishUIReactor* a, IUnknown** pUnk, ZcPublishUIReactorInfo* pInfo)
    {
    }

    internal static unsafe void vni(ZcPublishUIReactor* a, char* lpszRegRoot, [MarshalAs(UnmanagedType.U1)] bool bIsReadRegistry)
    {
    }

    internal static void InitializeNer()
    {
        ner = nez * 3.0;
    }

    internal static void InitializeNfb()
    {
        nfb = nff * 3.0;
    }

    internal static void InitializeNev()
    {
        nev = nff * 5.0;
    }

    internal static void InitializeNfc()
    {
        nfc = nff * 7.0;
    }

    /// <summary>
    /// ORs flag into the word at offset 8, which the callbacks test. Adding a bit twice has no
    /// further effect.
    /// </summary>
    internal static unsafe void DmmReactorAddFlag(MgDwfMetadataManagerReactor* a, int flag)
    {
        *(int*)((nint)a + 8) = *(int*)((nint)a + 8) | flag;
    }

    /// <summary>
    /// Clears flag and returns true once no bits remain. For example, flags 6 minus 2 leave 4 and
    /// return false, and then minus 4 leave 0 and return true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DmmReactorRemoveFlag(MgDwfMetadataManagerReactor* a, int flag)
    {
        *(int*)((nint)a + 8) = *(int*)((nint)a + 8) & ~flag;
        return (byte)(*(int*)((nint)a + 8) == 0 ? 1 : 0) != 0;
    }

    /// <summary>
    /// Sets a publish-reactor event bit in the word at offset 8.
    /// </summary>
    internal static unsafe void PublishReactorAddFlag(MgPublishReactor* a, int flag)
    {
        *(int*)((nint)a + 8) = *(int*)((nint)a + 8) | flag;
    }

    /// <summary>
    /// Clears the bit and reports whether the reactor has no event bits left.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool PublishReactorRemoveFlag(MgPublishReactor* a, int flag)
    {
        *(int*)((nint)a + 8) = *(int*)((nint)a + 8) & ~flag;
        return (byte)(*(int*)((nint)a + 8) == 0 ? 1 : 0) != 0;
    }

    /// <summary>
    /// Sets a UI-reactor event bit in the word at offset 8.
    /// </summary>
    internal static unsafe void PublishUIReactorAddFlag(MgPublishUIReactor* a, int flag)
    {
        *(int*)((nint)a + 8) = *(int*)((nint)a + 8) | flag;
    }

    /// <summary>
    /// Clears the bit and returns true when the flag word has become zero.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool PublishUIReactorRemoveFlag(MgPublishUIReactor* a, int flag)
    {
        *(int*)((nint)a + 8) = *(int*)((nint)a + 8) & ~flag;
        return (byte)(*(int*)((nint)a + 8) == 0 ? 1 : 0) != 0;
    }

    /// <summary>
    /// The handle is kept as a 32-bit int in slot 0. PublisherRootAssign, PublisherRootGet and
    /// PublisherRootFree all rebuild the GCHandle from that slot, so this method must run first.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static unsafe PublisherGcRoot* PublisherRootInit(PublisherGcRoot* a)
    {
        // Allocates a normal GCHandle with no target. PublisherRootFree must free it, or the handle leaks.
        IntPtr b = (IntPtr)GCHandle.Alloc(null);
        *(int*)a = (int)b.ToPointer();
        return a;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot. PublisherRootGet and PublisherRootAssign must not be
    /// called after this.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void PublisherRootFree(PublisherGcRoot* a)
    {
        IntPtr b = new IntPtr(*(int*)a);
        GCHandle e = (GCHandle)b;
        e.Free();
        *(int*)a = 0;
    }

    /// <summary>
    /// Changes the target of the existing handle in place. While assigned, the handle keeps the
    /// Publisher alive for native callbacks.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe PublisherGcRoot* PublisherRootAssign(PublisherGcRoot* a, Publisher t)
    {
        IntPtr b = new IntPtr(*(int*)a);
        GCHandle e = (GCHandle)b;
        e.Target = t;
        return a;
    }

    /// <summary>
    /// Returns the handle's target cast to Publisher. Before PublisherRootAssign has run, the
    /// target is null, so this returns null.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe Publisher PublisherRootGet(PublisherGcRoot* a)
    {
        IntPtr b = new IntPtr(*(int*)a);
        GCHandle e = (GCHandle)b;
        return (Publisher)e.Target;
    }

    internal static unsafe void RegisterStaticObjectCleanup37()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup37));
    }

    internal static void InitializeNhg()
    {
        nhg = nhm * 3.0;
    }

    internal static void InitializeNho()
    {
        nho = nhs * 3.0;
    }

    internal static void InitializeNhj()
    {
        nhj = nhs * 5.0;
    }

    internal static void InitializeNhp()
    {
        nhp = nhs * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup38()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup38));
    }

    internal static void InitializeNim()
    {
        nim = nis * 3.0;
    }

    internal static void InitializeNiu()
    {
        niu = niy * 3.0;
    }

    internal static void InitializeNip()
    {
        nip = niy * 5.0;
    }

    internal static void InitializeNiv()
    {
        niv = niy * 7.0;
    }

    internal static unsafe void RegisterStaticObjectCleanup39()
    {
        _atexit_m((delegate*<void>)(&StaticObjectCleanup39));
    }

    internal static void InitializeNju()
    {
        nju = nka * 3.0;
    }

    internal static void InitializeNkc()
    {
        nkc = nkg * 3.0;
    }

    internal static void InitializeNjx()
    {
        njx = nkg * 5.0;
    }

    internal static void InitializeNkd()
    {
        nkd = nkg * 7.0;
    }

    /// <summary>
    /// The element count is kept at offset 8 of the tree.
    /// </summary>
    internal static unsafe uint IntMapSize(IntMapTree* a)
    {
        return (uint)(*(int*)((nint)a + 8));
    }

    /// <summary>
    /// The head node at offset 4 serves as the end position, so the iterator just holds the head's
    /// address.
    /// </summary>
    internal static unsafe IntMapIterator* IntMapEnd(IntMapTree* a, IntMapIterator* b)
    {
        *(int*)b = *(int*)((nint)a + 4);
        return (IntMapIterator*)b;
    }

    /// <summary>
    /// Stores whatever node IntMapTreeFindNode returns as the iterator's position.
    /// </summary>
    internal static unsafe IntMapIterator* IntMapFind(IntMapTree* a, IntMapIterator* b, int* _Keyval)
    {
        *(int*)b = (int)IntMapTreeFindNode(a, _Keyval);
        return (IntMapIterator*)b;
    }

    /// <summary>
    /// Deletes the head node, which must be done after the real nodes are erased.
    /// </summary>
    internal static unsafe void IntMapFreeHead(IntMapTreeVal* a)
    {
        delete((void*)*(int*)((nint)a + 4));
    }

    /// <summary>
    /// Nodes keep left, parent and right links at 0, 4 and 8, then the key/value pair at 12, so the
    /// key sits at offset 12.
    /// </summary>
    internal static unsafe int* IntMapNodeKey(IntMapTreeNodes._Node* _Pnode)
    {
        return (int*)((nint)_Pnode + 12);
    }

    internal static unsafe IntMapPairAllocator* IntMapAllocatorInit(IntMapPairAllocator* a)
    {
        return a;
    }

    /// <summary>
    /// Orders keys by plain signed int comparison.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IntMapKeyLessCompare(IntMapKeyLess* a, int* _Left, int* _Right)
    {
        return (byte)(*_Left < *_Right ? 1 : 0) != 0;
    }

    /// <summary>
    /// The pair begins 12 bytes into the node the iterator points at.
    /// </summary>
    internal static unsafe IntMapPair* IntMapIteratorValue(IntMapIterator* a)
    {
        return (IntMapPair*)(*(int*)a + 12);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IntMapConstIteratorEquals(IntMapConstIterator* a, IntMapConstIterator* _Right)
    {
        return (byte)(*(int*)a == *(int*)_Right ? 1 : 0) != 0;
    }

    internal static unsafe IntMapTreeNodes._Node* IntMapIteratorBaseNode(IntMapIteratorBase* a)
    {
        return (IntMapTreeNodes._Node*)*(int*)a;
    }

    internal static unsafe IntMapPair* IntMapNodeValue(IntMapTreeNodes._Node* _Pnode)
    {
        return (IntMapPair*)((nint)_Pnode + 12);
    }

    [SpecialName]
    internal static unsafe IntMapPairAllocator* IntMapAllocatorInit(IntMapPairAllocator* a, IntMapPairAllocator* b)
    {
        return a;
    }

    internal static unsafe void IntMapDeallocateNodes(IntMapNodeAllocator* a, IntMapTreeNodes._Node* _Ptr, uint __unnamed001)
    {
        delete(_Ptr);
    }

    internal static unsafe IntMapIterator* IntMapIteratorInit(IntMapIterator* a, IntMapTreeNodes._Node* _Pnode, IntMapTreeVal* _Plist)
    {
        *(int*)a = (int)_Pnode;
        return a;
    }

    internal static unsafe IntMapPair* IntMapConstIteratorValue(IntMapConstIterator* a)
    {
        return (IntMapPair*)(*(int*)a + 12);
    }

    /// <summary>
    /// The head's left link (offset 0) holds the leftmost node, so the head address itself is that
    /// slot.
    /// </summary>
    internal static unsafe IntMapTreeNodes._Node** IntMapLeftmost(IntMapTree* a)
    {
        return (IntMapTreeNodes._Node**)*(int*)((nint)a + 4);
    }

    /// <summary>
    /// The head's parent link (offset 4) holds the root.
    /// </summary>
    internal static unsafe IntMapTreeNodes._Node** IntMapRoot(IntMapTree* a)
    {
        return (IntMapTreeNodes._Node**)(*(int*)((nint)a + 4) + 4);
    }

    /// <summary>
    /// Color and nil marker are single bytes at offsets 20 and 21. A nonzero byte at 21 marks the
    /// head and nil nodes.
    /// </summary>
    internal static unsafe sbyte* IntMapNodeColor(IntMapTreeNodes._Node* _Pnode)
    {
        return (sbyte*)((nint)_Pnode + 20);
    }

    internal static unsafe sbyte* IntMapNodeIsNil(IntMapTreeNodes._Node* _Pnode)
    {
        return (sbyte*)((nint)_Pnode + 21);
    }

    /// <summary>
    /// Left, parent and right links are at offsets 0, 4 and 8 of a node.
    /// </summary>
    internal static unsafe IntMapTreeNodes._Node** IntMapNodeLeft(IntMapTreeNodes._Node* _Pnode)
    {
        return (IntMapTreeNodes._Node**)_Pnode;
    }

    internal static unsafe IntMapTreeNodes._Node** IntMapNodeParent(IntMapTreeNodes._Node* _Pnode)
    {
        return (IntMapTreeNodes._Node**)((nint)_Pnode + 4);
    }

    internal static unsafe IntMapTreeNodes._Node** IntMapNodeRight(IntMapTreeNodes._Node* _Pnode)
    {
        return (IntMapTreeNodes._Node**)((nint)_Pnode + 8);
    }

    internal static unsafe IntMapTreeNodes* IntMapTreeNodesInit(IntMapTreeNodes* a, IntMapKeyLess* _Parg, IntMapPairAllocator* _Al)
    {
        IntMapKeyLess b = *_Parg;
        return a;
    }

    /// <summary>
    /// Allocates storage for _Count nodes through AllocateIntMapNodes.
    /// </summary>
    internal static unsafe IntMapTreeNodes._Node* IntMapAllocateNodes(IntMapNodeAllocator* a, uint _Count)
    {
        return AllocateIntMapNodes(_Count, 0);
    }

    internal static unsafe IntMapConstIterator* IntMapConstIteratorInit(IntMapConstIterator* a, IntMapTreeNodes._Node* _Pnode, IntMapTreeVal* _Plist)
    {
        *(int*)a = (int)_Pnode;
        return a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IntMapConstIteratorNotEquals(IntMapConstIterator* a, IntMapConstIterator* _Right)
    {
        return (byte)((byte)(*(int*)a == *(int*)_Right ? 1 : 0) == 0 ? 1 : 0) != 0;
    }

    /// <summary>
    /// Deletes every real node under _Rootnode. Each right subtree is erased by recursion while the
    /// loop walks down the left links, so recursion depth follows right branches only.
    /// </summary>
    internal static unsafe void IntMapEraseSubtree(IntMapTree* a, IntMapTreeNodes._Node* _Rootnode)
    {
        IntMapTreeNodes._Node* b = _Rootnode;
        // A subtree that starts at a nil node (byte at 21 nonzero) is empty and nothing is
        // deleted.
        if (*(sbyte*)((nint)_Rootnode + 21) == 0)
        {
            do
            {
                // The right child and the left link are read before the current node is deleted,
                // because they cannot be read from freed memory.
                IntMapEraseSubtree(a, (IntMapTreeNodes._Node*)*(int*)((nint)b + 8));
                b = (IntMapTreeNodes._Node*)*(int*)b;
                delete(_Rootnode);
                _Rootnode = b;
            }
            while (*(sbyte*)((nint)b + 21) == 0);
        }
    }

    /// <summary>
    /// The head's right link (offset 8) holds the rightmost node.
    /// </summary>
    internal static unsafe IntMapTreeNodes._Node** IntMapRightmost(IntMapTree* a)
    {
        return (IntMapTreeNodes._Node**)(*(int*)((nint)a + 4) + 8);
    }

    internal static unsafe IntMapTraits* vuy(IntMapTraits* a, IntMapKeyLess _Parg)
    {
        return a;
    }

    internal static unsafe IntMapConstIterator* IntMapConstIteratorDecrement(IntMapConstIterator* a)
    {
        IntMapIteratorBaseDecrement((IntMapIteratorBase*)a);
        return a;
    }

    internal static unsafe IntMapIteratorBase* IntMapIteratorBaseInit(IntMapIteratorBase* a, IntMapTreeNodes._Node* _Pnode, IntMapTreeVal* _Plist)
    {
        *(int*)a = (int)_Pnode;
        return a;
    }

    /// <summary>
    /// Builds a node from _Val, inserts it with _Where as the position hint and writes the
    /// resulting position into b.
    /// </summary>
    internal static unsafe IntMapIterator* IntMapInsertWithHint(IntMapTree* a, IntMapIterator* b, IntMapConstIterator _Where, IntMapPair* _Val)
    {
        InsertIntMapNode(a, b, _Where, BuildIntMapNode((IntMapTreeVal*)a, _Val));
        return b;
    }

    /// <summary>
    /// The key is the first int of the pair, and the mapped value follows at offset 4.
    /// </summary>
    internal static unsafe int* IntMapValueKey(IntMapPair* _Val)
    {
        return (int*)_Val;
    }

    internal static unsafe IntMapPair* vve(IntMapPair* _Val)
    {
        return _Val;
    }

    internal static unsafe void vvf(IntMapPairAllocator* _Alval, IntMapPair* _Pdest)
    {
    }

    internal static unsafe IntMapNodeAllocator* IntMapNodeAllocatorInit(IntMapNodeAllocator* a, IntMapPairAllocator* b)
    {
        return a;
    }

    internal static unsafe void IntMapDestroyValue(IntMapPairAllocator* a, IntMapPair* _Ptr)
    {
    }

    internal static unsafe IntMapConstIterator* IntMapConstIteratorInit(IntMapConstIterator* a)
    {
        *(int*)a = 0;
        return a;
    }

    internal static unsafe IntMapConstIterator* IntMapConstIteratorIncrement(IntMapConstIterator* a)
    {
        IntMapIteratorBaseIncrement((IntMapIteratorBase*)a);
        return a;
    }

    internal static unsafe uint IntMapMaxSize(IntMapTree* a)
    {
        return 536870911u;
    }

    internal static unsafe IntMapIterator* IntMapIteratorIncrement(IntMapIterator* a)
    {
        IntMapIteratorBaseIncrement((IntMapIteratorBase*)a);
        return a;
    }

    internal static unsafe IntMapIteratorBase* IntMapIteratorBaseInit(IntMapIteratorBase* a)
    {
        *(int*)a = 0;
        return a;
    }

    internal static unsafe uint IntMapAllocatorMaxSize(IntMapPairAllocator* a)
    {
        return 536870911u;
    }

    internal static unsafe IntMapPair* vvs(IntMapPair* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void vvu(IntMapPair* _Ptr)
    {
    }

    internal static unsafe IntMapIterator* vvw(IntMapIterator* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Copies the 8-byte pair (key, then value) into _Pdest, skipping the copy when _Pdest is null.
    /// </summary>
    internal static unsafe void IntMapConstructValue(IntMapPairAllocator* _Alval, IntMapPair* _Pdest, IntMapPair* _Src)
    {
        IntMapPair* a = _Pdest;
        bool b = false;
        try
        {
            if (_Pdest != null)
            {
                *(int*)_Pdest = *(int*)_Src;
                *(int*)((nint)_Pdest + 4) = *(int*)((nint)_Src + 4);
            }
            b = true;
        }
        finally
        {
            // b becomes true only after the copy finishes, so _Pdest is deleted only if the copy
            // left by an exception.
            if (!b)
            {
                delete(a, _Pdest);
            }
        }
    }
}
