/*
 * Bridges native plot-reactor callbacks to managed events and supplies low-level helpers for
 * several native value types stored in 32-bit slots: name/value pairs that own two wide-character
 * buffers, a growable vector of those pairs, a three-string resource record and its resizable
 * array, a property-array copy constructor, and field accessors for a navigation tree node. Each
 * plot callback wraps its native pointers, builds an event-args object and raises the matching
 * event on a new PlotReactorManager with a null sender. The vector helpers grow and push using the
 * pair copy constructors. Teardown walks the used range in 8-byte steps and frees each pair's
 * buffers before the storage is released. One-line initializers set statics as multiples of other
 * statics and must run after their source fields are set.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.PlottingServices;

internal partial class Module1
{
    /// <summary>
    /// Reads mlq, so mlq must already hold its value when this runs; for example, mlq 2.0 gives mlh
    /// 10.0.
    /// </summary>
    internal static void InitializeMlh() => mlh = mlq * 5.0;

    internal static void InitializeMln() => mln = mlq * 7.0;

    /// <summary>
    /// Queues StaticObjectCleanup22 to run when the module unloads.
    /// </summary>
    internal static unsafe void RegisterStaticObjectCleanup22() => _atexit_m(&StaticObjectCleanup22);

    /// <summary>
    /// Depends on mms being set first; a zero mms leaves mmm at 0.0.
    /// </summary>
    internal static void InitializeMmm() => mmm = mms * 3.0;

    /// <summary>
    /// mmu, mmp and mmv are all derived from mmy, at 3, 5 and 7 times its value, so all three go
    /// stale if mmy changes later.
    /// </summary>
    internal static void InitializeMmu() => mmu = mmy * 3.0;

    internal static void InitializeMmp() => mmp = mmy * 5.0;

    internal static void InitializeMmv() => mmv = mmy * 7.0;

    /// <summary>
    /// Teardown goes only through the base destructor, which is reached by reinterpreting the
    /// pointer as ZcPlPlotReactor*.
    /// </summary>
    internal static unsafe void DestroyUnmanagedPlotReactor(UnmanagedPlotReactor* reactor) => DestructPlotReactorBase((ZcPlPlotReactor*)reactor);

    /// <summary>
    /// The reactor argument is not read. The native plot type is cast to the managed PlotType by
    /// numeric value, so the two enums must keep matching values.
    /// </summary>
    internal static unsafe void OnBeginPlot(UnmanagedPlotReactor* reactor, ZcPlPlotProgress* pPlotProgress, ZcPlPlotReactor.PlotType type)
    {
        nint progressPtr = (nint)pPlotProgress;
        // The progress pointer is handed to the managed wrapper as an address, and false is passed
        // as the second argument.
        PlotProgress instance = new PlotProgress(progressPtr, false);
        BeginPlotEventArgs e = new BeginPlotEventArgs(instance, (PlotType)type);
        // A new PlotReactorManager is created for each callback, and the raise call passes a null
        // sender, so handlers cannot use the sender to tell reactors apart.
        new PlotReactorManager().raise_BeginPlot(null, e);
    }

    internal static unsafe void OnBeginDocument(UnmanagedPlotReactor* reactor, ZcPlPlotInfo* plotInfo, char* pDocname, int nCopies, [MarshalAs(UnmanagedType.U1)] bool bPlotToFile, char* pFilename)
    {
        // new string(char*) copies characters up to the first null terminator, so the managed name
        // and file stay usable after the native buffers go away.
        string name = new string(pDocname);
        string file = new string(pFilename);
        nint plotInfoPtr = (nint)plotInfo;
        PlotInfo info = new PlotInfo(plotInfoPtr, false);
        // Copy count and the plot-to-file flag pass through unchanged; the wrapper for plotInfo is
        // created with false, as in the other callbacks.
        BeginDocumentEventArgs e = new BeginDocumentEventArgs(info, name, nCopies, bPlotToFile, file);
        new PlotReactorManager().raise_BeginDocument(null, e);
    }

    internal static unsafe void OnBeginPage(UnmanagedPlotReactor* reactor, ZcPlPlotPageInfo* pageInfo, ZcPlPlotInfo* plotInfo, [MarshalAs(UnmanagedType.U1)] bool bLastPage)
    {
        nint plotInfoPtr = (nint)plotInfo;
        PlotInfo info = new PlotInfo(plotInfoPtr, false);
        nint pageInfoPtr = (nint)pageInfo;
        PlotPageInfo instance = new PlotPageInfo(pageInfoPtr, false);
        // The args take the page wrapper first, then the plot-info wrapper, then bLastPage.
        BeginPageEventArgs e = new BeginPageEventArgs(instance, info, bLastPage);
        new PlotReactorManager().raise_BeginPage(null, e);
    }

    internal static unsafe void OnEndPage(UnmanagedPlotReactor* reactor, ZcPlPlotProgress.SheetCancelStatus status)
    {
        // The native sheet status is cast to the managed SheetCancelStatus by numeric value, so
        // both enums must keep the same numbering.
        EndPageEventArgs e = new EndPageEventArgs((SheetCancelStatus)status);
        new PlotReactorManager().raise_EndPage(null, e);
    }

    internal static unsafe void OnEndDocument(UnmanagedPlotReactor* reactor, ZcPlPlotProgress.PlotCancelStatus status)
    {
        // Same value cast as OnEndPage, but for the plot-level PlotCancelStatus.
        EndDocumentEventArgs e = new EndDocumentEventArgs((PlotCancelStatus)status);
        new PlotReactorManager().raise_EndDocument(null, e);
    }

    internal static unsafe void OnEndPlot(UnmanagedPlotReactor* reactor, ZcPlPlotProgress.PlotCancelStatus status)
    {
        // OnEndPlot and OnEndDocument build their args from the same status type and differ only
        // in the args class and the event raised.
        EndPlotEventArgs e = new EndPlotEventArgs((PlotCancelStatus)status);
        new PlotReactorManager().raise_EndPlot(null, e);
    }

    internal static unsafe void OnPlotCancelled(UnmanagedPlotReactor* reactor)
    {
        // Cancellation carries no data, so a plain EventArgs is raised.
        EventArgs e = new EventArgs();
        new PlotReactorManager().raise_PlotCancelled(null, e);
    }

    internal static unsafe void OnPageCancelled(UnmanagedPlotReactor* reactor)
    {
        // Mirrors OnPlotCancelled for a single page.
        EventArgs e = new EventArgs();
        new PlotReactorManager().raise_PageCancelled(null, e);
    }

    /// <summary>
    /// Passes the address of StaticObjectCleanup23 to _atexit_m, like the other
    /// RegisterStaticObjectCleanup methods.
    /// </summary>
    internal static unsafe void RegisterStaticObjectCleanup23() => _atexit_m(&StaticObjectCleanup23);

    internal static void InitializeMoc() => moc = moi * 3.0;

    internal static void InitializeMok() => mok = moo * 3.0;

    internal static void InitializeMof() => mof = moo * 5.0;

    internal static void InitializeMol() => mol = moo * 7.0;

    internal static unsafe void RegisterStaticObjectCleanup24() => _atexit_m(&StaticObjectCleanup24);

    /// <summary>
    /// Slot +0 holds the name buffer and slot +4 holds the value buffer, each as a 32-bit address.
    /// A zero slot means there is no buffer and is skipped, so a pair built from two null strings
    /// frees nothing.
    /// </summary>
    internal static unsafe void DestroyNameValuePair(ZcNameValuePair* pair)
    {
        uint name = (uint)(*(int*)pair);
        if (name != 0u)
        {
            // The slots are not reset after freeing, so a pair must be destroyed only once.
            DeleteArray(name);
        }
        uint value = (uint)(*(int*)((byte*)pair + 4));
        if (value != 0u)
        {
            DeleteArray(value);
        }
    }

    /// <summary>
    /// Each non-null string gets its own buffer and is copied including its terminator; a null
    /// string leaves its slot at 0. For example, name "ab" measures 3 chars including the
    /// terminator and requests 6 bytes.
    /// </summary>
    internal static unsafe ZcNameValuePair* ConstructNameValuePair(ZcNameValuePair* pair, char* name, char* value)
    {
        if (name != null)
        {
            char* end = name;
            while (*end != '\0')
            {
                end++;
            }
            // The +1 counts the terminator, which the copy loop below also writes.
            uint length = (uint)(end - name) + 1u;
            // Shifting left by one turns a char count into bytes, at two bytes per char. A count
            // above 2147483647 would overflow when doubled, so uint.MaxValue is requested instead.
            void* buffer = NewArray(length <= 2147483647u ? length << 1 : uint.MaxValue);
            *(int*)pair = (int)buffer;
            char* source = name;
            char* target = (char*)buffer;
            // The check comes after the store, so the terminator is copied and the buffer ends
            // null-terminated.
            while (true)
            {
                char current = *source;
                *target = current;
                source++;
                target++;
                if (current == '\0')
                {
                    break;
                }
            }
        }
        else
        {
            *(int*)pair = 0;
        }
        // Same steps as for the name, but the buffer address goes into slot +4.
        if (value != null)
        {
            char* end = value;
            while (*end != '\0')
            {
                end++;
            }
            uint length = (uint)(end - value) + 1u;
            void* buffer = NewArray(length <= 2147483647u ? length << 1 : uint.MaxValue);
            *(int*)((byte*)pair + 4) = (int)buffer;
            char* source = value;
            char* target = (char*)buffer;
            while (true)
            {
                char current = *source;
                *target = current;
                source++;
                target++;
                if (current == '\0')
                {
                    break;
                }
            }
        }
        else
        {
            *(int*)((byte*)pair + 4) = 0;
        }
        return pair;
    }

    /// <summary>
    /// Returns the stored buffer, which is null when the pair was built from a null name.
    /// </summary>
    internal static unsafe char* GetNameValuePairName(ZcNameValuePair* pair) => (char*)(*(int*)pair);

    internal static unsafe char* GetNameValuePairValue(ZcNameValuePair* pair) => (char*)(*(int*)((byte*)pair + 4));

    internal static void InitializeMpi() => mpi = mpo * 3.0;

    internal static void InitializeMpq() => mpq = mpu * 3.0;

    internal static void InitializeMpl() => mpl = mpu * 5.0;

    internal static void InitializeMpr() => mpr = mpu * 7.0;

    /// <summary>
    /// Zeroing first, last and end of capacity gives an empty vector with no storage, so both size
    /// and capacity read 0.
    /// </summary>
    internal static unsafe std.NameValueVector* ConstructNameValueVector(std.NameValueVector* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    /// <summary>
    /// _Val may point into this vector's own storage, and growing it through ReserveNameValueVector can move the
    /// buffer. So an inside pointer is first turned into an index, (address - first) / 8, and the
    /// address is worked out again after any growth. For example, with first at 0x1000 and _Val at
    /// 0x1018 the index is 3. Layout: first at +0, last at +4, end of capacity at +8, allocator at
    /// +12.
    /// </summary>
    internal static unsafe void PushBackNameValue(std.NameValueVector* vector, ZcNameValuePair* _Val)
    {
        uint last = (uint)(*(int*)((byte*)vector + 4));
        // True only when _Val lies in the half-open range [first, last), which is the range of
        // constructed elements.
        bool inside = !((uint)_Val >= last) && !((uint)(*(int*)vector) > (uint)_Val);
        if (inside)
        {
            uint index = (uint)(((int)_Val - *(int*)vector) >> 3);
            // The vector is full when last has reached the end of capacity, and only then is it
            // grown by at least one.
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                ReserveNameValueVector(vector, 1u);
            }
            // The destination is last and the source is recomputed from index, both reread after
            // any growth. If the buffer moved to 0x2000, index 3 gives source 0x2018.
            ConstructNameValueCopy((std.NameValueAllocator*)((byte*)vector + 12), (ZcNameValuePair*)(*(int*)((byte*)vector + 4)), (ZcNameValuePair*)((int)(index * 8u) + *(int*)vector));
            *(int*)((byte*)vector + 4) += 8;
        }
        else
        {
            // The outside case needs no index, because growing this vector cannot move a pair that
            // lives elsewhere.
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                ReserveNameValueVector(vector, 1u);
            }
            ConstructNameValueCopy((std.NameValueAllocator*)((byte*)vector + 12), (ZcNameValuePair*)(*(int*)((byte*)vector + 4)), _Val);
            *(int*)((byte*)vector + 4) += 8;
        }
    }

    /// <summary>
    /// Destruction is the same as Tidy, which frees the pairs and the storage and leaves the vector
    /// empty.
    /// </summary>
    internal static unsafe void DestroyNameValueVector(std.NameValueVector* vector) => TidyNameValueVector(vector);

    /// <summary>
    /// An iterator here is a single 32-bit address; begin is first and end, below, is last.
    /// </summary>
    internal static unsafe std.NameValueIterator* GetNameValueVectorBegin(std.NameValueVector* vector, std.NameValueIterator* iterator)
    {
        *(int*)iterator = *(int*)vector;
        return iterator;
    }

    internal static unsafe std.NameValueIterator* GetNameValueVectorEnd(std.NameValueVector* vector, std.NameValueIterator* iterator)
    {
        *(int*)iterator = *(int*)((byte*)vector + 4);
        return iterator;
    }

    /// <summary>
    /// The caller must keep _Pos below GetNameValueVectorSize. The address is first + _Pos*8, so
    /// _Pos 2 gives first + 16.
    /// </summary>
    internal static unsafe ZcNameValuePair* GetNameValueAt(std.NameValueVector* vector, uint _Pos) => (ZcNameValuePair*)((int)(_Pos * 8u) + *(int*)vector);

    /// <summary>
    /// Iterators are compared by their stored address alone.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NameValueIteratorsDiffer(std.NameValueConstIterator* iterator, std.NameValueConstIterator* _Right) => *(int*)iterator != *(int*)_Right;

    internal static unsafe std.NameValueConstIterator* GetNameValueVectorBegin(std.NameValueVector* vector, std.NameValueConstIterator* iterator)
    {
        *(int*)iterator = *(int*)vector;
        return iterator;
    }

    internal static unsafe std.NameValueConstIterator* GetNameValueVectorEnd(std.NameValueVector* vector, std.NameValueConstIterator* iterator)
    {
        *(int*)iterator = *(int*)((byte*)vector + 4);
        return iterator;
    }

    /// <summary>
    /// Subtraction binds before the shift, so the size is (last - first) &gt;&gt; 3; a span of 24
    /// bytes means 3 pairs.
    /// </summary>
    internal static unsafe uint GetNameValueVectorSize(std.NameValueVector* vector) => (uint)(*(int*)((byte*)vector + 4) - *(int*)vector >> 3);

    /// <summary>
    /// Uses the same half-open test as PushBackNameValue, so last itself counts as outside.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsInsideNameValueVector(std.NameValueVector* vector, ZcNameValuePair* _Ptr) => !((uint)_Ptr >= (uint)(*(int*)((byte*)vector + 4))) && !((uint)(*(int*)vector) > (uint)_Ptr);

    /// <summary>
    /// Does work only when storage exists. It orphans iterators, destroys every pair from first up
    /// to last, frees the block, and then zeroes all three slots so that a second call finds an
    /// empty vector.
    /// </summary>
    internal static unsafe void TidyNameValueVector(std.NameValueVector* vector)
    {
        if (0 != *(int*)vector)
        {
            OrphanAll((std._Container_base0*)vector);
            ZcNameValuePair* last = (ZcNameValuePair*)(*(int*)((byte*)vector + 4));
            ZcNameValuePair* current = (ZcNameValuePair*)(*(int*)vector);
            // An allocated but empty vector skips the loop and only frees its storage.
            if (current != last)
            {
                std.NameValueVector* allocator = (std.NameValueVector*)((byte*)vector + 12);
                do
                {
                    DestroyNameValueInAllocator((std.NameValueAllocator*)allocator, current);
                    current = (ZcNameValuePair*)((byte*)current + 8);
                }
                while (current != last);
            }
            // Storage is freed only after every element's buffers have been released.
            delete((void*)(*(int*)vector));
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    internal static unsafe void OrphanNameValueRange(std.NameValueVector* vector, ZcNameValuePair* first, ZcNameValuePair* last) { }

    /// <summary>
    /// Zeroes the same three slots as ConstructNameValueVector; _Al is not read.
    /// </summary>
    internal static unsafe std.NameValueVectorVal* ConstructNameValueVectorValue(std.NameValueVectorVal* vectorValue, std.NameValueAllocator* _Al)
    {
        *(int*)vectorValue = 0;
        *(int*)((byte*)vectorValue + 4) = 0;
        *(int*)((byte*)vectorValue + 8) = 0;
        return vectorValue;
    }

    internal static unsafe void DestroyNameValueVectorValue(std.NameValueVectorVal* vectorValue) { }

    internal static unsafe std.NameValueAllocator* ConstructNameValueAllocator(std.NameValueAllocator* allocator) => allocator;

    [SpecialName]
    internal static unsafe std.NameValueAllocator* ConstructNameValueAllocator(std.NameValueAllocator* allocator, std.NameValueAllocator* other) => allocator;

    /// <summary>
    /// Only the element address is stored; _Pvector is not kept.
    /// </summary>
    internal static unsafe std.NameValueIterator* ConstructNameValueIterator(std.NameValueIterator* iterator, ZcNameValuePair* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)iterator = (int)_Parg;
        return iterator;
    }

    /// <summary>
    /// Advancing by 8 bytes moves past one pair, matching the element stride used everywhere else
    /// here.
    /// </summary>
    internal static unsafe std.NameValueIterator* IncrementNameValueIterator(std.NameValueIterator* iterator)
    {
        *(int*)iterator = *(int*)iterator + 8;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NameValueIteratorsEqual(std.NameValueConstIterator* iterator, std.NameValueConstIterator* _Right) => *(int*)iterator == *(int*)_Right;

    /// <summary>
    /// Capacity is (end - first) &gt;&gt; 3, counted in pairs and not bytes.
    /// </summary>
    internal static unsafe uint GetNameValueVectorCapacity(std.NameValueVector* vector) => (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 3);

    /// <summary>
    /// This constant is also the limit in GetNameValueGrowCapacity and
    /// GetNameValueAllocatorMaxSize.
    /// </summary>
    internal static unsafe uint GetNameValueVectorMaxSize(std.NameValueVector* vector) => 536870911u;

    internal static unsafe void DestroyNameValueRange(std.NameValueVector* vector, ZcNameValuePair* _First, ZcNameValuePair* _Last)
    {
        ZcNameValuePair* current = _First;
        if (_First != _Last)
        {
            std.NameValueVector* allocator = (std.NameValueVector*)((byte*)vector + 12);
            do
            {
                DestroyNameValueInAllocator((std.NameValueAllocator*)allocator, current);
                current = (ZcNameValuePair*)((byte*)current + 8);
            }
            while (current != _Last);
        }
    }

    /// <summary>
    /// Grows capacity by half. For example, capacity 10 gives half 5 and grown 15; a request for 20
    /// then returns 20 because 15 is too small.
    /// </summary>
    internal static unsafe uint GetNameValueGrowCapacity(std.NameValueVector* vector, uint _Count)
    {
        uint capacity = (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 3);
        uint half = capacity >> 1;
        uint grown;
        // If adding half would pass the maximum size, grown becomes 0, so the result falls back to
        // _Count.
        if (536870911u - half < capacity)
        {
            grown = 0u;
        }
        else
        {
            grown = half + capacity;
        }
        uint result = grown;
        if (grown < _Count)
        {
            result = _Count;
        }
        return result;
    }

    /// <summary>
    /// The element count is ignored; only the block address is needed to free it.
    /// </summary>
    internal static unsafe void DeallocateNameValues(std.NameValueAllocator* allocator, ZcNameValuePair* _Ptr, uint __unnamed001) => delete((void*)_Ptr);

    /// <summary>
    /// The count goes to AllocateNameValueBuffer with a null second argument; the allocator
    /// parameter is not read.
    /// </summary>
    internal static unsafe ZcNameValuePair* AllocateNameValues(std.NameValueAllocator* allocator, uint _Count) => AllocateNameValueBuffer(_Count, null);

    internal static unsafe std.NameValueConstIterator* ConstructNameValueIterator(std.NameValueConstIterator* iterator, ZcNameValuePair* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)iterator = (int)_Parg;
        return iterator;
    }

    internal static unsafe std.NameValueConstIterator* IncrementNameValueIterator(std.NameValueConstIterator* iterator)
    {
        *(int*)iterator = *(int*)iterator + 8;
        return iterator;
    }

    internal static unsafe void CheckNameValueIteratorsCompatible(std.NameValueConstIterator* iterator, std.NameValueConstIterator* other) { }

    internal static unsafe uint GetNameValueAllocatorMaxSize(std.NameValueAllocator* allocator) => 536870911u;

    /// <summary>
    /// Copies the iterator range into raw storage at _Ptr, using the vector's allocator at +12 and
    /// the non-scalar tag.
    /// </summary>
    internal static unsafe ZcNameValuePair* CopyNameValuesUninitialized(std.NameValueVector* vector, std.NameValueConstIterator _First, std.NameValueConstIterator _Last, ZcNameValuePair* _Ptr) => UninitializedCopyNameValueIterators(_First, _Last, _Ptr, (std.NameValueAllocator*)((byte*)vector + 12), default(std._Nonscalar_ptr_iterator_tag));

    internal static unsafe ZcNameValuePair* GetNameValueAddress(ZcNameValuePair* _Val) => _Val;

    internal static unsafe ZcNameValuePair* ForwardNameValue(ZcNameValuePair* _Arg) => _Arg;

    /// <summary>
    /// Both slots are zeroed before SetNameValuePairName and SetNameValuePairValue run, so they start from an empty pair. Copying a
    /// pair onto itself is skipped. If either call throws, the finally block calls the two-argument
    /// delete on the destination before the exception continues.
    /// </summary>
    internal static unsafe void ConstructNameValueCopy(std.NameValueAllocator* _Alval, ZcNameValuePair* _Pdest, ZcNameValuePair* _Src)
    {
        ZcNameValuePair* target = _Pdest;
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                *(int*)_Pdest = 0;
                *(int*)((byte*)_Pdest + 4) = 0;
                // Because both slots were already zeroed, a self-copy ends as an empty pair and
                // not as the original contents.
                if (_Pdest != _Src)
                {
                    // The setters receive the source's raw 32-bit slot values for name and value.
                    SetNameValuePairName(_Pdest, *(int*)_Src);
                    SetNameValuePairValue(_Pdest, *(int*)((byte*)_Src + 4));
                }
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Forwards to UninitializedCopyNameValuePointers with the vector's allocator at +12, a 0
    /// argument and the non-scalar tag.
    /// </summary>
    internal static unsafe ZcNameValuePair* MoveNameValuesUninitialized(std.NameValueVector* vector, ZcNameValuePair* _First, ZcNameValuePair* _Last, ZcNameValuePair* _Ptr) => UninitializedCopyNameValuePointers(_First, _Last, _Ptr, (std.NameValueAllocator*)((byte*)vector + 12), 0, default(std._Nonscalar_ptr_iterator_tag));

    /// <summary>
    /// Walks [_First, _Last) in 8-byte steps and destroys each pair; an empty range does nothing.
    /// </summary>
    internal static unsafe void DestroyNameValues(ZcNameValuePair* _First, ZcNameValuePair* _Last, std.NameValueAllocator* _Al)
    {
        ZcNameValuePair* current = _First;
        if (_First != _Last)
        {
            do
            {
                DestroyNameValueInAllocator(_Al, current);
                current = (ZcNameValuePair*)((byte*)current + 8);
            }
            while (current != _Last);
        }
    }

    /// <summary>
    /// Follows the same steps as ConstructNameValueCopy. The allocator is not read.
    /// </summary>
    internal static unsafe void ConstructNameValueInAllocator(std.NameValueAllocator* allocator, ZcNameValuePair* _Ptr, ZcNameValuePair* _Val)
    {
        ZcNameValuePair* target = _Ptr;
        bool constructed = false;
        try
        {
            if (_Ptr != null)
            {
                *(int*)_Ptr = 0;
                *(int*)((byte*)_Ptr + 4) = 0;
                if (_Ptr != _Val)
                {
                    SetNameValuePairName(_Ptr, *(int*)_Val);
                    SetNameValuePairValue(_Ptr, *(int*)((byte*)_Val + 4));
                }
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, (void*)_Ptr);
            }
        }
    }

    /// <summary>
    /// Iterator-range copy into raw memory, sharing the helper used by CopyNameValuesUninitialized.
    /// </summary>
    internal static unsafe ZcNameValuePair* UninitializedCopyNameValues(std.NameValueConstIterator _First, std.NameValueConstIterator _Last, ZcNameValuePair* _Dest, std.NameValueAllocator* _Al) => UninitializedCopyNameValueIterators(_First, _Last, _Dest, _Al, default(std._Nonscalar_ptr_iterator_tag));

    /// <summary>
    /// The pointer-range counterpart, the same call as MoveNameValuesUninitialized minus the vector
    /// lookup.
    /// </summary>
    internal static unsafe ZcNameValuePair* UninitializedMoveNameValues(ZcNameValuePair* _First, ZcNameValuePair* _Last, ZcNameValuePair* _Dest, std.NameValueAllocator* _Al) => UninitializedCopyNameValuePointers(_First, _Last, _Dest, _Al, 0, default(std._Nonscalar_ptr_iterator_tag));

    /// <summary>
    /// Returns the same default tag whatever pointers are passed.
    /// </summary>
    internal static unsafe std._Nonscalar_ptr_iterator_tag GetNameValuePointerCategory(ZcNameValuePair* first, ZcNameValuePair* second)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// The tag parameter is ignored; the loop matches the three-argument DestroyNameValues.
    /// </summary>
    internal static unsafe void DestroyNameValues(ZcNameValuePair* _First, ZcNameValuePair* _Last, std.NameValueAllocator* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            do
            {
                DestroyNameValueInAllocator(_Al, _First);
                _First = (ZcNameValuePair*)((byte*)_First + 8);
            }
            while (_First != _Last);
        }
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag GetNameValueIteratorCategory(std.NameValueConstIterator* iterator, ZcNameValuePair** pointer)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Ignores its argument and returns null.
    /// </summary>
    internal static unsafe ZcNameValuePair* GetNullNameValue(ZcNameValuePair* pair) => null;

    /// <summary>
    /// Frees the name and value buffers like DestroyNameValuePair; the allocator is not read and
    /// the slots keep their old addresses.
    /// </summary>
    internal static unsafe void DestroyNameValueInAllocator(std.NameValueAllocator* _Alval, ZcNameValuePair* _Pdest)
    {
        uint name = (uint)(*(int*)_Pdest);
        if (name != 0u)
        {
            DeleteArray(name);
        }
        uint value = (uint)(*(int*)((byte*)_Pdest + 4));
        if (value != 0u)
        {
            DeleteArray(value);
        }
    }

    internal static unsafe void DestroyNameValueAt(std.NameValueAllocator* allocator, ZcNameValuePair* _Ptr)
    {
        uint name = (uint)(*(int*)_Ptr);
        if (name != 0u)
        {
            DeleteArray(name);
        }
        uint value = (uint)(*(int*)((byte*)_Ptr + 4));
        if (value != 0u)
        {
            DeleteArray(value);
        }
    }

    /// <summary>
    /// Yields the pair address stored in the iterator; at end it points one past the last pair.
    /// </summary>
    internal static unsafe ZcNameValuePair* DereferenceNameValueIterator(std.NameValueConstIterator* iterator) => (ZcNameValuePair*)(*(int*)iterator);

    /// <summary>
    /// Same construction steps as ConstructNameValueCopy. On failure, delete receives _Pdest for
    /// both arguments.
    /// </summary>
    internal static unsafe void ConstructNameValueFromSource(std.NameValueAllocator* _Alval, ZcNameValuePair* _Pdest, ZcNameValuePair* _Src)
    {
        ZcNameValuePair* place = _Pdest;
        ZcNameValuePair* target = _Pdest;
        bool constructed = false;
        try
        {
            if (_Pdest != null)
            {
                *(int*)_Pdest = 0;
                *(int*)((byte*)_Pdest + 4) = 0;
                if (_Pdest != _Src)
                {
                    SetNameValuePairName(_Pdest, *(int*)_Src);
                    SetNameValuePairValue(_Pdest, *(int*)((byte*)_Src + 4));
                }
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, (void*)place);
            }
        }
    }

    internal static unsafe void DestroyNameValue(ZcNameValuePair* _Ptr)
    {
        uint name = (uint)(*(int*)_Ptr);
        if (name != 0u)
        {
            DeleteArray(name);
        }
        uint value = (uint)(*(int*)((byte*)_Ptr + 4));
        if (value != 0u)
        {
            DeleteArray(value);
        }
    }

    /// <summary>
    /// Always frees the two buffers. The pair itself is freed too only when bit 1 of flags is set:
    /// flags 1 frees the buffers and the pair, while flags 0 frees only the buffers.
    /// </summary>
    internal static unsafe void* DeleteNameValuePair(ZcNameValuePair* pair, uint flags)
    {
        uint name = (uint)(*(int*)pair);
        if (name != 0u)
        {
            DeleteArray(name);
        }
        uint value = (uint)(*(int*)((byte*)pair + 4));
        if (value != 0u)
        {
            DeleteArray(value);
        }
        if ((flags & 1u) != 0)
        {
            delete((void*)pair);
        }
        // The pointer is returned in both cases, so after a flags-1 call it must not be
        // dereferenced.
        return pair;
    }

    /// <summary>
    /// Same zero-then-copy steps as ConstructNameValueCopy, with self-copy leaving an empty pair.
    /// </summary>
    internal static unsafe void ConstructNameValueAt(std.NameValueAllocator* allocator, ZcNameValuePair* _Ptr, ZcNameValuePair* _Val)
    {
        ZcNameValuePair* place = _Ptr;
        ZcNameValuePair* target = _Ptr;
        bool constructed = false;
        try
        {
            if (_Ptr != null)
            {
                *(int*)_Ptr = 0;
                *(int*)((byte*)_Ptr + 4) = 0;
                if (_Ptr != _Val)
                {
                    SetNameValuePairName(_Ptr, *(int*)_Val);
                    SetNameValuePairValue(_Ptr, *(int*)((byte*)_Val + 4));
                }
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, (void*)place);
            }
        }
    }

    internal static unsafe ZcNameValuePair* ForwardNameValueArgument(ZcNameValuePair* _Arg) => _Arg;

    /// <summary>
    /// Same steps again, without an allocator parameter.
    /// </summary>
    internal static unsafe void ConstructNameValue(ZcNameValuePair* _Ptr, ZcNameValuePair* _Val)
    {
        ZcNameValuePair* place = _Ptr;
        ZcNameValuePair* target = _Ptr;
        bool constructed = false;
        try
        {
            if (_Ptr != null)
            {
                *(int*)_Ptr = 0;
                *(int*)((byte*)_Ptr + 4) = 0;
                if (_Ptr != _Val)
                {
                    SetNameValuePairName(_Ptr, *(int*)_Val);
                    SetNameValuePairValue(_Ptr, *(int*)((byte*)_Val + 4));
                }
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)target, (void*)place);
            }
        }
    }

    internal static unsafe void RegisterStaticObjectCleanup25() => _atexit_m(&StaticObjectCleanup25);

    internal static void InitializeMqo() => mqo = mqu * 3.0;

    internal static void InitializeMqw() => mqw = mra * 3.0;

    internal static void InitializeMqr() => mqr = mra * 5.0;

    internal static void InitializeMqx() => mqx = mra * 7.0;

    internal static unsafe void RegisterStaticObjectCleanup26() => _atexit_m(&StaticObjectCleanup26);

    /// <summary>
    /// The three string slots at +0, +4 and +8 start at 0, which DestroyResourceInfo treats as
    /// empty.
    /// </summary>
    internal static unsafe ZcDMMResourceInfo* ConstructResourceInfo(ZcDMMResourceInfo* info)
    {
        *(int*)info = 0;
        *(int*)((byte*)info + 4) = 0;
        *(int*)((byte*)info + 8) = 0;
        return info;
    }

    /// <summary>
    /// Frees each of the three buffers only when its slot is nonzero; the slots are not reset
    /// afterwards.
    /// </summary>
    internal static unsafe void DestroyResourceInfo(ZcDMMResourceInfo* info)
    {
        uint first = (uint)(*(int*)info);
        if (first != 0u)
        {
            DeleteArray(first);
        }
        uint second = (uint)(*(int*)((byte*)info + 4));
        if (second != 0u)
        {
            DeleteArray(second);
        }
        uint third = (uint)(*(int*)((byte*)info + 8));
        if (third != 0u)
        {
            DeleteArray(third);
        }
    }

    internal static void InitializeMru() => mru = msa * 3.0;

    internal static void InitializeMsc() => msc = msh * 3.0;

    internal static void InitializeMrx() => mrx = msh * 5.0;

    internal static void InitializeMsd() => msd = msh * 7.0;

    /// <summary>
    /// Layout: data at +0, physical length at +4, logical length at +8, grow length at +12. data
    /// starts at 0 so EPlotPropertyArrayAllocate allocates new storage instead of sharing the source's buffer.
    /// </summary>
    [SpecialName]
    internal static unsafe EPlotPropertyArray* CopyConstructEPlotPropertyArray(EPlotPropertyArray* array, EPlotPropertyArray* source)
    {
        *(int*)array = 0;
        *(int*)((byte*)array + 4) = *(int*)((byte*)source + 4);
        *(int*)((byte*)array + 8) = *(int*)((byte*)source + 8);
        *(int*)((byte*)array + 12) = *(int*)((byte*)source + 12);
        // A source with a logical length of 0 or less yields physical length 0, so no buffer is
        // allocated. For example, physical 8 with logical 0 gives a copy with no storage.
        if (*(int*)((byte*)array + 8) <= 0)
        {
            *(int*)((byte*)array + 4) = 0;
        }
        // Items are copied only when the physical length is positive and
        // EPlotPropertyArrayAllocate returns true.
        if (*(int*)((byte*)array + 4) > 0 && EPlotPropertyArrayAllocate(array))
        {
            // The count passed is the logical length, so physical 8 with logical 3 copies 3 items
            // into an 8-slot buffer.
            CopyEPlotPropertyItems(*(int*)array, (uint)(*(int*)((byte*)array + 4)), *(int*)source, (uint)(*(int*)((byte*)array + 8)), false, false);
        }
        return array;
    }

    /// <summary>
    /// Same copy rules as CopyConstructEPlotPropertyArray. Only the logical-length count of items is copied
    /// into the new buffer.
    /// </summary>
    [SpecialName]
    internal static unsafe ResourceInfoArray* CopyConstructResourceInfoArray(ResourceInfoArray* array, ResourceInfoArray* source)
    {
        *(int*)array = 0;
        *(int*)((byte*)array + 4) = *(int*)((byte*)source + 4);
        *(int*)((byte*)array + 8) = *(int*)((byte*)source + 8);
        *(int*)((byte*)array + 12) = *(int*)((byte*)source + 12);
        // Same empty-source rule as the property array: a logical length of 0 or less drops the
        // physical length to 0.
        if (*(int*)((byte*)array + 8) <= 0)
        {
            *(int*)((byte*)array + 4) = 0;
        }
        if (*(int*)((byte*)array + 4) > 0 && ResourceInfoArrayAllocate(array))
        {
            // The destination is the fresh buffer and the source is the original's buffer, with
            // the item count taken from the logical length.
            CopyResourceInfoItems((ZcDMMResourceInfo*)(*(int*)array), (uint)(*(int*)((byte*)array + 4)), (ZcDMMResourceInfo*)(*(int*)source), (uint)(*(int*)((byte*)array + 8)), false, false);
        }
        return array;
    }

    /// <summary>
    /// The logical length starts at 0 whatever the initial physical length is.
    /// </summary>
    internal static unsafe ResourceInfoArray* ConstructResourceInfoArray(ResourceInfoArray* array, int initPhysicalLength, int initGrowLength)
    {
        *(int*)array = 0;
        *(int*)((byte*)array + 4) = initPhysicalLength;
        *(int*)((byte*)array + 8) = 0;
        *(int*)((byte*)array + 12) = initGrowLength;
        // With initPhysicalLength of 0 or less, data stays 0 and no allocation happens; the
        // allocate result is not checked.
        if (initPhysicalLength > 0)
        {
            ResourceInfoArrayAllocate(array);
        }
        return array;
    }

    internal static unsafe void DestroyResourceInfoArray(ResourceInfoArray* array)
    {
        // The physical length is passed with the buffer, so the free step sees the full allocated
        // slot count and not just the used items.
        ResourceInfoArrayFreeBuffer(array, (ZcDMMResourceInfo*)(*(int*)array), (uint)(*(int*)((byte*)array + 4)));
    }

    /// <summary>
    /// Inserts at index logical length, which is the end.
    /// </summary>
    internal static unsafe int AppendResourceInfo(ResourceInfoArray* array, ZcDMMResourceInfo* value)
    {
        ResourceInfoArrayInsertAt(array, *(int*)((byte*)array + 8), value);
        // Rereads the logical length after the insert; if the insert raised it from 4 to 5, the
        // result is 4, the new item's index.
        return *(int*)((byte*)array + 8) - 1;
    }

    /// <summary>
    /// nCopyLen, bMove and bSameBuffer are not read. nCount items of 12 bytes each are copied
    /// through the three string setters, and a count of 0 returns at once.
    /// </summary>
    internal static unsafe void CopyResourceInfoItems(ZcDMMResourceInfo* pDest, uint nCopyLen, ZcDMMResourceInfo* pSource, uint nCount, [MarshalAs(UnmanagedType.U1)] bool bMove, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        if (nCount == 0)
        {
            return;
        }
        ZcDMMResourceInfo* target = pDest;
        while (true)
        {
            nCount--;
            // An item whose target and source addresses match is skipped, so an overlapping copy
            // to the same place leaves it untouched.
            if (target != pSource)
            {
                SetResourceInfoFirstString(target, *(int*)pSource);
                SetResourceInfoSecondString(target, *(int*)((byte*)pSource + 4));
                SetResourceInfoThirdString(target, *(int*)((byte*)pSource + 8));
            }
            pSource = (ZcDMMResourceInfo*)((byte*)pSource + 12);
            target = (ZcDMMResourceInfo*)((byte*)target + 12);
            if (nCount == 0)
            {
                break;
            }
        }
    }

    /// <summary>
    /// A negative or unchanged length leaves the array as it is. Otherwise the old buffer is
    /// detached and data is set to 0, so ResourceInfoArrayAllocate allocates a fresh one. Items are copied across, and
    /// only then is the old buffer released using its old physical length.
    /// </summary>
    internal static unsafe ResourceInfoArray* SetResourceInfoPhysicalLength(ResourceInfoArray* array, int newLength)
    {
        int physicalLength = *(int*)((byte*)array + 4);
        if (newLength == physicalLength || newLength < 0)
        {
            return array;
        }
        ZcDMMResourceInfo* oldItems = (ZcDMMResourceInfo*)(*(int*)array);
        uint oldLength = (uint)physicalLength;
        *(int*)((byte*)array + 4) = newLength;
        *(int*)array = 0;
        // A shrink clips the logical length. With logical 10 and new length 6, the logical length
        // becomes 6, so only 6 items are copied.
        if (newLength < *(int*)((byte*)array + 8))
        {
            *(int*)((byte*)array + 8) = newLength;
        }
        // A new length of 0 skips allocation and leaves data at 0, but the old buffer is still
        // freed below.
        if (newLength != 0 && ResourceInfoArrayAllocate(array))
        {
            CopyResourceInfoItems((ZcDMMResourceInfo*)(*(int*)array), (uint)(*(int*)((byte*)array + 4)), oldItems, (uint)(*(int*)((byte*)array + 8)), true, false);
        }
        // Uses the old physical length saved before the field was overwritten, since the field now
        // holds newLength.
        ResourceInfoArrayFreeBuffer(array, oldItems, oldLength);
        return array;
    }

    internal static unsafe void RegisterStaticObjectCleanup27() => _atexit_m(&StaticObjectCleanup27);

    /// <summary>
    /// Thin wrapper returning the string's buffer pointer from ZcStringBuffer.
    /// </summary>
    internal static unsafe char* GetStringPointer(ZcString* text) => ZcStringBuffer(text);

    internal static unsafe ZcString* AssignString(ZcString* text, ZcString* acs) => ZcStringAssign(text, acs);

    /// <summary>
    /// mtd comes from mtk; mtm, mth and mtn below all come from mtq.
    /// </summary>
    internal static void InitializeMtd() => mtd = mtk * 3.0;

    internal static void InitializeMtm() => mtm = mtq * 3.0;

    internal static void InitializeMth() => mth = mtq * 5.0;

    internal static void InitializeMtn() => mtn = mtq * 7.0;

    internal static unsafe void DestroyNavTreeNode(Zc3dDwfNavTreeNode* node) { }

    /// <summary>
    /// The name string is embedded in the node at +4, so the pointer is valid only while the node
    /// is.
    /// </summary>
    internal static unsafe ZcString* GetNavigationNodeName(ZcMg3dDwfNavigationTreeNode* node) => (ZcString*)((byte*)node + 4);

    /// <summary>
    /// The key array is embedded at +16, so it is returned by address and not copied.
    /// </summary>
    internal static unsafe NavigationKeyArray* GetNavigationNodeKeys(ZcMg3dDwfNavigationTreeNode* node) => (NavigationKeyArray*)((byte*)node + 16);

    /// <summary>
    /// Keys are assigned through NavigationKeyArrayAssign, not by copying raw bytes, so the node's key array keeps its
    /// own storage.
    /// </summary>
    internal static unsafe void SetNavigationNodeKeys(ZcMg3dDwfNavigationTreeNode* node, NavigationKeyArray* keys)
    {
        NavigationKeyArrayAssign((NavigationKeyArray*)((byte*)node + 16), keys);
    }

    /// <summary>
    /// Any nonzero byte at +12 counts as a group; SetNavigationNodeGroup writes that byte.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsNavigationNodeGroup(ZcMg3dDwfNavigationTreeNode* node) => *((byte*)node + 12) != 0;

    /// <summary>
    /// The children array is embedded at +32.
    /// </summary>
    internal static unsafe NavTreeNodeArray* GetNavigationNodeChildren(ZcMg3dDwfNavigationTreeNode* node) => (NavTreeNodeArray*)((byte*)node + 32);

    /// <summary>
    /// The block flag is the byte at +13, right after the group flag.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsNavigationNodeBlock(ZcMg3dDwfNavigationTreeNode* node) => *((byte*)node + 13) != 0;

    /// <summary>
    /// The name is assigned through ZcStringAssign, as in AssignString.
    /// </summary>
    internal static unsafe void SetNavigationNodeName(ZcMg3dDwfNavigationTreeNode* node, ZcString* name)
    {
        ZcStringAssign((ZcString*)((byte*)node + 4), name);
    }

    /// <summary>
    /// Stores the flag as a single byte at +12, the byte IsNavigationNodeGroup reads.
    /// </summary>
    internal static unsafe void SetNavigationNodeGroup(ZcMg3dDwfNavigationTreeNode* node, [MarshalAs(UnmanagedType.U1)] bool bIsGroup)
    {
        *(bool*)((byte*)node + 12) = bIsGroup;
    }

    /// <summary>
    /// Stores the flag at +13, the byte IsNavigationNodeBlock reads.
    /// </summary>
    internal static unsafe void SetNavigationNodeBlock(ZcMg3dDwfNavigationTreeNode* node, [MarshalAs(UnmanagedType.U1)] bool bIsBlock)
    {
        *(bool*)((byte*)node + 13) = bIsBlock;
    }
}
