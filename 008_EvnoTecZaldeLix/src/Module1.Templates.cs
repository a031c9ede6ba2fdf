/*
 * Implements the container operations that the other Module1 partial files call. These cover
 * growable ZcArray-style arrays, a std::vector of name-value pairs, std::map red-black trees and
 * owned wide-string slots, each reached through byte offsets into 32-bit layouts. An array insert
 * first copies the incoming value aside. If the logical length has reached the physical length, it
 * then grows the buffer through that array type's setter. Byte-copyable element types are shifted
 * with memmove, while int arrays and resource infos are shifted by element assignment. Array
 * allocators construct every physical slot and free-buffer routines destroy the given count. A map
 * insert builds a node first, and RbInsert then either links and rebalances it or returns the
 * existing node so the caller can discard the new one.
 */
using System;

/// <summary>
/// The template code the pieces call but whose bodies were native: ZcArray insert, allocate and
/// release, std::map tree operations and node construction, std::vector growth and uninitialized
/// copies, and the string setters of the DMM and name-value records. Layouts are the pieces' own
/// 32-bit ones.
/// </summary>
internal partial class Module1
{
    // ZcArray header: buffer at +0, physical length at +4, logical length at +8, grow length at +12.
    // A full array grows by its grow length (at least one element) before an insert.
    private static unsafe bool ZcArrayIsFull(void* a) => *(int*)((byte*)a + 8) >= *(int*)((byte*)a + 4);

    /// <summary>
    /// Example: with a logical length of 4, a grow length of 0 gives 5 and a grow length of 8 gives
    /// 12.
    /// </summary>
    private static unsafe int ZcArrayGrownLength(void* a) => *(int*)((byte*)a + 8) + Math.Max(*(int*)((byte*)a + 12), 1);

    /// <summary>
    /// Sizes the new buffer from the physical length already stored at +4 and writes it to +0
    /// without freeing what was there, so a caller replacing a buffer must detach the old one
    /// first, as EPlotPropertyArrayResize does.
    /// </summary>
    private static unsafe bool ZcArrayAllocate(void* a, uint elementSize)
    {
        uint length = (uint)(*(int*)((byte*)a + 4));
        // The byte count saturates at uint.MaxValue instead of wrapping. For example, 10 elements
        // of 16 bytes ask for 160, but a length whose product would overflow asks for an
        // impossible size rather than a small one.
        void* buffer = NewArray(length <= uint.MaxValue / elementSize ? length * elementSize : uint.MaxValue);
        *(int*)a = (int)buffer;
        // On failure both lengths drop to zero, so the array reads as empty with no buffer.
        if (buffer == null)
        {
            *(int*)((byte*)a + 4) = 0;
            *(int*)((byte*)a + 8) = 0;
            return false;
        }
        return true;
    }

    /// <summary>Opens a slot at index in a byte-copyable array with room for one more, and fills it.</summary>
    private static unsafe void ZcArrayStoreAt(void* a, int index, void* item, int elementSize)
    {
        // The caller must already have made room for one more element, since only the logical
        // length is advanced here.
        byte* buffer = (byte*)*(int*)a;
        int length = *(int*)((byte*)a + 8);
        // Inserting at index == length appends without moving anything. Otherwise, elements
        // [index, length) slide up one slot. For example, with physical 8, logical 5, index 2 and
        // size 4, 12 bytes move from offset 8 to offset 12 into 20 bytes of room.
        if (index < length)
        {
            memmove_s(buffer + (index + 1) * elementSize, (uint)((*(int*)((byte*)a + 4) - index - 1) * elementSize), buffer + index * elementSize, (uint)((length - index) * elementSize));
        }
        memcpy_s(buffer + index * elementSize, (uint)elementSize, item, (uint)elementSize);
        *(int*)((byte*)a + 8) = length + 1;
    }

    internal static unsafe WindowArray* WindowArrayInsertAt(WindowArray* a, int index, HWND__** value)
    {
        // The value is read into a local before the grow, so a value pointing into this array's
        // own buffer is not read after the buffer may have been replaced.
        int item = *(int*)value;
        if (ZcArrayIsFull(a))
        {
            WindowArrayResize(a, ZcArrayGrownLength(a));
        }
        ZcArrayStoreAt(a, index, &item, 4);
        return a;
    }

    /// <summary>
    /// Same copy, grow and store sequence as the window array, with the int array's physical-length
    /// setter doing the grow.
    /// </summary>
    internal static unsafe NativeIntArray* IntArrayInsertAt(NativeIntArray* a, int index, int* value)
    {
        int item = *value;
        if (ZcArrayIsFull(a))
        {
            IntArraySetPhysicalLength(a, ZcArrayGrownLength(a));
        }
        ZcArrayStoreAt(a, index, &item, 4);
        return a;
    }

    internal static unsafe StringPointerArray* StringPointerArrayInsertAt(StringPointerArray* a, int index, char** value)
    {
        int item = *(int*)value;
        if (ZcArrayIsFull(a))
        {
            StringPointerArraySetPhysicalLength(a, ZcArrayGrownLength(a));
        }
        ZcArrayStoreAt(a, index, &item, 4);
        return a;
    }

    internal static unsafe NavigationKeyArray* NavigationKeyArrayInsertAt(NavigationKeyArray* a, int index, int* value)
    {
        int item = *value;
        if (ZcArrayIsFull(a))
        {
            NavigationKeyArraySetPhysicalLength(a, ZcArrayGrownLength(a));
        }
        ZcArrayStoreAt(a, index, &item, 4);
        return a;
    }

    internal static unsafe NavTreeNodeArray* NavTreeNodeArrayInsertAt(NavTreeNodeArray* a, int index, Zc3dDwfNavTreeNode** value)
    {
        int item = *(int*)value;
        if (ZcArrayIsFull(a))
        {
            NavTreeNodeArraySetPhysicalLength(a, ZcArrayGrownLength(a));
        }
        ZcArrayStoreAt(a, index, &item, 4);
        return a;
    }

    /// <summary>
    /// Object ids are 4 bytes each and need no per-slot construction.
    /// </summary>
    internal static unsafe bool NativeObjectIdArrayAllocate(NativeObjectIdArray* a) => ZcArrayAllocate(a, 4);

    /// <summary>
    /// Ids own nothing, so nCount is not needed and only the buffer itself is deleted. A null
    /// buffer is skipped, and the result is always true.
    /// </summary>
    internal static unsafe bool NativeObjectIdArrayFreeBuffer(NativeObjectIdArray* a, ZcDbObjectId* pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    internal static unsafe NativeIntArray* IntArrayInitWithLengths(NativeIntArray* a, int initPhysicalLength, int initGrowLength) => IntArrayInit(a, initPhysicalLength, initGrowLength);

    // Arrays of 16-byte int arrays: every slot is a constructed array, and elements are assigned with IntArrayAssign.
    internal static unsafe bool SubIntArrayAllocate(NativeSubIntArray* a)
    {
        // Every physical slot is default-constructed, including those past the logical length, so
        // a later IntArrayAssign into any slot up to the physical length has a constructed target.
        if (!ZcArrayAllocate(a, 16))
        {
            return false;
        }
        NativeIntArray* item = (NativeIntArray*)*(int*)a;
        for (int i = *(int*)((byte*)a + 4); i > 0; i--, item = (NativeIntArray*)((byte*)item + 16))
        {
            IntArrayInitDefault(item);
        }
        return true;
    }

    internal static unsafe bool SubIntArrayFreeBuffer(NativeSubIntArray* a, NativeIntArray* pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            for (uint i = 0; i < nCount; i++)
            {
                // Each of the nCount inner arrays releases its own buffer before the outer block
                // is deleted.
                IntArrayRelease((NativeIntArray*)((byte*)pBuf + i * 16));
            }
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    internal static unsafe NativeSubIntArray* SubIntArrayInsertAt(NativeSubIntArray* a, int index, NativeIntArray* value)
    {
        // The value is first copied into a temporary, which keeps it valid even if it lives inside
        // this array and the grow reallocates.
        NativeIntArray item;
        IntArrayInitDefault(&item);
        IntArrayAssign(&item, value);
        if (ZcArrayIsFull(a))
        {
            SubIntArraySetPhysicalLength(a, ZcArrayGrownLength(a));
        }
        byte* buffer = (byte*)*(int*)a;
        // Elements are shifted from the end down by assignment. For example, with logical 3 and
        // index 1, slot 3 is assigned from slot 2 and slot 2 from slot 1, and then slot 1 gets the
        // copy. Slot 3 is already constructed because the allocator constructs every physical
        // slot.
        for (int i = *(int*)((byte*)a + 8); i > index; i--)
        {
            IntArrayAssign((NativeIntArray*)(buffer + i * 16), (NativeIntArray*)(buffer + (i - 1) * 16));
        }
        IntArrayAssign((NativeIntArray*)(buffer + index * 16), &item);
        *(int*)((byte*)a + 8) += 1;
        // Releasing the temporary frees only its own buffer, because IntArrayAssign gave the
        // stored slot its own copy.
        IntArrayRelease(&item);
        return a;
    }

    // Arrays of 32-byte full sub-entity paths: an object id array header, then type, index and class.
    internal static unsafe bool FullSubentPathArrayAllocate(FullSubentPathArray* a)
    {
        if (!ZcArrayAllocate(a, 32))
        {
            return false;
        }
        byte* path = (byte*)*(int*)a;
        for (int i = *(int*)((byte*)a + 4); i > 0; i--, path += 32)
        {
            // Zeroes the first 28 bytes of each path, which covers the id array's buffer and
            // lengths plus the following fields. Then +12 sets the id array's grow length to 8.
            for (int slot = 0; slot < 7; slot++)
            {
                *(int*)(path + slot * 4) = 0;
            }
            *(int*)(path + 12) = 8;
        }
        return true;
    }

    internal static unsafe bool FullSubentPathArrayFreeBuffer(FullSubentPathArray* a, ZcDbFullSubentPath* pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            for (uint i = 0; i < nCount; i++)
            {
                NativeObjectIdArray* ids = (NativeObjectIdArray*)((byte*)pBuf + i * 32);
                // Each path's id array is passed its own buffer from +0 and its physical length
                // from +4.
                NativeObjectIdArrayFreeBuffer(ids, (ZcDbObjectId*)*(int*)ids, (uint)(*(int*)((byte*)ids + 4)));
            }
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    // Arrays of 12-byte resource infos, each owning three strings.
    internal static unsafe bool ResourceInfoArrayAllocate(ResourceInfoArray* a)
    {
        if (!ZcArrayAllocate(a, 12))
        {
            return false;
        }
        byte* info = (byte*)*(int*)a;
        for (int i = *(int*)((byte*)a + 4); i > 0; i--, info += 12)
        {
            // Each physical slot gets constructed strings, so AssignResourceInfo can later replace
            // them through the setters.
            ConstructResourceInfo((ZcDMMResourceInfo*)info);
        }
        return true;
    }

    internal static unsafe bool ResourceInfoArrayFreeBuffer(ResourceInfoArray* a, ZcDMMResourceInfo* pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            for (uint i = 0; i < nCount; i++)
            {
                DestroyResourceInfo((ZcDMMResourceInfo*)((byte*)pBuf + i * 12));
            }
            DeleteArray((void*)pBuf);
        }
        return true;
    }

    private static unsafe void AssignResourceInfo(ZcDMMResourceInfo* target, ZcDMMResourceInfo* source)
    {
        // Each setter makes its own copy, so target and source never share a string, and shifting
        // one slot onto another leaves both owning separate text.
        SetResourceInfoFirstString(target, *(int*)source);
        SetResourceInfoSecondString(target, *(int*)((byte*)source + 4));
        SetResourceInfoThirdString(target, *(int*)((byte*)source + 8));
    }

    internal static unsafe ResourceInfoArray* ResourceInfoArrayInsertAt(ResourceInfoArray* a, int index, ZcDMMResourceInfo* value)
    {
        // Three 4-byte words on the stack form a temporary resource info, which holds a deep copy
        // of value for the same reason as the int array insert.
        int* item = stackalloc int[3];
        ConstructResourceInfo((ZcDMMResourceInfo*)item);
        AssignResourceInfo((ZcDMMResourceInfo*)item, value);
        if (ZcArrayIsFull(a))
        {
            SetResourceInfoPhysicalLength(a, ZcArrayGrownLength(a));
        }
        byte* buffer = (byte*)*(int*)a;
        for (int i = *(int*)((byte*)a + 8); i > index; i--)
        {
            AssignResourceInfo((ZcDMMResourceInfo*)(buffer + i * 12), (ZcDMMResourceInfo*)(buffer + (i - 1) * 12));
        }
        AssignResourceInfo((ZcDMMResourceInfo*)(buffer + index * 12), (ZcDMMResourceInfo*)item);
        *(int*)((byte*)a + 8) += 1;
        // Destroying the temporary frees its three string copies, while the stored slot keeps the
        // copies made when it was assigned.
        DestroyResourceInfo((ZcDMMResourceInfo*)item);
        return a;
    }

    // Arrays of ePlot properties, copied as the bytes of the CAD's property record.
    internal static unsafe bool EPlotPropertyArrayAllocate(EPlotPropertyArray* a) => ZcArrayAllocate(a, (uint)sizeof(ZcDMMEPlotProperty));

    internal static unsafe void CopyEPlotPropertyItems(int pDest, uint nBufLen, int pSource, uint nCount, bool bMove, bool bSameBuffer)
    {
        // Counts are in elements. nBufLen is the destination's capacity, both are scaled to bytes
        // by the record size, and bMove is not consulted.
        uint size = (uint)sizeof(ZcDMMEPlotProperty);
        if (nCount == 0u)
        {
            return;
        }
        // Overlapping source and destination in the same buffer need memmove, while distinct
        // buffers use memcpy.
        if (bSameBuffer)
        {
            memmove_s((void*)pDest, nBufLen * size, (void*)pSource, nCount * size);
        }
        else
        {
            memcpy_s((void*)pDest, nBufLen * size, (void*)pSource, nCount * size);
        }
    }

    private static unsafe void EPlotPropertyArrayResize(EPlotPropertyArray* a, int newLength)
    {
        int physicalLength = *(int*)((byte*)a + 4);
        if (newLength == physicalLength || newLength < 0)
        {
            return;
        }
        // The old buffer is detached from +0 before allocating, because ZcArrayAllocate overwrites
        // that field.
        void* oldBuffer = (void*)*(int*)a;
        *(int*)((byte*)a + 4) = newLength;
        *(int*)a = 0;
        // Shrinking below the logical length truncates it, so only surviving elements are copied.
        if (newLength < *(int*)((byte*)a + 8))
        {
            *(int*)((byte*)a + 8) = newLength;
        }
        // If newLength is 0 or allocation fails, the copy is skipped. A failed allocation has
        // already zeroed both lengths, so the array ends empty after the old buffer is deleted.
        // For example, going from physical 4 and logical 4 to 5 allocates 5 slots and copies 4.
        if (newLength != 0 && EPlotPropertyArrayAllocate(a))
        {
            CopyEPlotPropertyItems(*(int*)a, (uint)newLength, (int)oldBuffer, (uint)(*(int*)((byte*)a + 8)), true, false);
        }
        if (oldBuffer != null)
        {
            DeleteArray(oldBuffer);
        }
    }

    internal static unsafe EPlotPropertyArray* EPlotPropertyArrayInsertAt(EPlotPropertyArray* a, int index, ZcDMMEPlotProperty* value)
    {
        int size = sizeof(ZcDMMEPlotProperty);
        // A byte-for-byte copy on the stack keeps the value intact if it points into the buffer
        // that the resize deletes.
        byte* item = stackalloc byte[size];
        memcpy_s(item, (uint)size, value, (uint)size);
        if (ZcArrayIsFull(a))
        {
            EPlotPropertyArrayResize(a, ZcArrayGrownLength(a));
        }
        ZcArrayStoreAt(a, index, item, size);
        return a;
    }

    // String slots of the DMM and name-value records: each owns a copy made with NewArray and freed with
    // DeleteArray. The copy is made before the old string goes, so a slot may be set from itself.
    private static unsafe void AssignWideString(void* slot, int value)
    {
        char* old = (char*)*(int*)slot;
        char* text = (char*)value;
        // Setting a slot to the pointer it already holds changes nothing.
        if (old == text)
        {
            return;
        }
        char* copy = null;
        if (text != null)
        {
            // The count includes the terminator. For example, "abc" gives length 4 and asks for 8
            // bytes. A length too large to double saturates the request at uint.MaxValue.
            uint length = 1u;
            while (text[length - 1] != '\0')
            {
                length++;
            }
            copy = (char*)NewArray(length <= 2147483647u ? length << 1 : uint.MaxValue);
            if (copy == null)
            {
                throw new OutOfMemoryException();
            }
            wcscpy_s(copy, length, text);
        }
        // A null value frees the old string and leaves the slot null.
        if (old != null)
        {
            DeleteArray((void*)old);
        }
        *(int*)slot = (int)copy;
    }

    /// <summary>
    /// The name lives at +0 of the 8-byte pair and the value at +4, each slot owning its own copy.
    /// </summary>
    internal static unsafe void SetNameValuePairName(ZcNameValuePair* pair, int name) => AssignWideString(pair, name);

    internal static unsafe void SetNameValuePairValue(ZcNameValuePair* pair, int value) => AssignWideString((byte*)pair + 4, value);

    /// <summary>
    /// The three strings of a resource info sit at +0, +4 and +8.
    /// </summary>
    internal static unsafe void SetResourceInfoFirstString(ZcDMMResourceInfo* info, int value) => AssignWideString(info, value);

    internal static unsafe void SetResourceInfoSecondString(ZcDMMResourceInfo* info, int value) => AssignWideString((byte*)info + 4, value);

    internal static unsafe void SetResourceInfoThirdString(ZcDMMResourceInfo* info, int value) => AssignWideString((byte*)info + 8, value);

    // std::vector<ZcNameValuePair>: first at +0, last at +4, end of storage at +8, allocator at +12;
    // 8-byte elements.
    internal static unsafe ZcNameValuePair* AllocateNameValueBuffer(uint count, ZcNameValuePair* unused)
    {
        // Rejects a count whose byte size, count times 8, would not fit in 32 bits. The pointer
        // argument is not read.
        if (count > uint.MaxValue / 8u)
        {
            throw new OutOfMemoryException();
        }
        return (ZcNameValuePair*)@new(count * 8u);
    }

    internal static unsafe ZcNameValuePair* UninitializedCopyNameValueIterators(std.NameValueConstIterator _First, std.NameValueConstIterator _Last, ZcNameValuePair* _Dest, std.NameValueAllocator* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        // Each iterator's first word is its element pointer, and that pointer is forwarded to the
        // pointer-range copy.
        return UninitializedCopyNameValuePointers((ZcNameValuePair*)*(int*)&_First, (ZcNameValuePair*)*(int*)&_Last, _Dest, _Al, 0, tag);
    }

    internal static unsafe ZcNameValuePair* UninitializedCopyNameValuePointers(ZcNameValuePair* _First, ZcNameValuePair* _Last, ZcNameValuePair* _Dest, std.NameValueAllocator* _Al, int unused, std._Nonscalar_ptr_iterator_tag tag)
    {
        // next marks one past the last element constructed so far. For example, copying three
        // pairs returns _Dest + 24.
        ZcNameValuePair* next = _Dest;
        try
        {
            for (; _First != _Last; _First = (ZcNameValuePair*)((byte*)_First + 8), next = (ZcNameValuePair*)((byte*)next + 8))
            {
                ConstructNameValueInAllocator(_Al, next, _First);
            }
        }
        catch
        {
            // On failure, only the elements already constructed in [_Dest, next) are destroyed
            // before the exception continues.
            DestroyNameValues(_Dest, next, _Al);
            throw;
        }
        return next;
    }

    internal static unsafe void ReserveNameValueVector(std.NameValueVector* vector, uint count)
    {
        uint size = GetNameValueVectorSize(vector);
        // Checks that count more elements would not pass the maximum size. Comparing max minus
        // count with the size avoids computing a sum that could overflow.
        if (GetNameValueVectorMaxSize(vector) - count < size)
        {
            throw new InvalidOperationException("vector<T> too long");
        }
        // From here, size is the total required. For example, size 3 with count 2 needs 5, which
        // returns early when the capacity is already at least 5.
        size += count;
        if (size <= GetNameValueVectorCapacity(vector))
        {
            return;
        }
        uint capacity = GetNameValueGrowCapacity(vector, size);
        std.NameValueAllocator* allocator = (std.NameValueAllocator*)((byte*)vector + 12);
        ZcNameValuePair* first = (ZcNameValuePair*)*(int*)vector;
        ZcNameValuePair* last = (ZcNameValuePair*)*(int*)((byte*)vector + 4);
        ZcNameValuePair* buffer = AllocateNameValues(allocator, capacity);
        try
        {
            // If moving throws, only the new buffer is freed and the vector still holds its old
            // pointers.
            MoveNameValuesUninitialized(vector, first, last, buffer);
        }
        catch
        {
            DeallocateNameValues(allocator, buffer, capacity);
            throw;
        }
        // The old size and old capacity are read while the vector still points at its old range,
        // since both are derived from those pointers.
        uint oldSize = GetNameValueVectorSize(vector);
        if (first != null)
        {
            DestroyNameValueRange(vector, first, last);
            DeallocateNameValues(allocator, first, GetNameValueVectorCapacity(vector));
        }
        // The three pointers are rewritten last. The end of storage is at buffer + capacity * 8,
        // and last is at buffer + oldSize * 8.
        OrphanAll((std._Container_base0*)vector);
        *(int*)((byte*)vector + 8) = (int)buffer + (int)(capacity * 8u);
        *(int*)((byte*)vector + 4) = (int)buffer + (int)(oldSize * 8u);
        *(int*)vector = (int)buffer;
    }

    // std::map red-black trees: node left at +0, parent at +4, right at +8, value at +12 with the key
    // first, color at +20 (0 red, 1 black), nil flag at +21; 24-byte nodes. The tree's head node is at
    // +4 (its parent is the root, its left and right the leftmost and rightmost) and its size at +8.
    private static unsafe byte* RbLink(byte* node, int offset) => (byte*)*(int*)(node + offset);

    private static unsafe void RbSetLink(byte* node, int offset, byte* target) => *(int*)(node + offset) = (int)target;

    /// <summary>
    /// Only the tree's head carries the nil flag. New nodes point their empty children at the head,
    /// so it stands for every missing child and for end().
    /// </summary>
    private static unsafe bool RbIsNil(byte* node) => *(sbyte*)(node + 21) != 0;

    private static unsafe bool RbIsRed(byte* node) => *(sbyte*)(node + 20) == 0;

    /// <summary>
    /// Pointer keys compare unsigned. For example, 0x80000000 sorts after 0x10, where a signed
    /// compare would put it first.
    /// </summary>
    private static unsafe bool RbKeyLess(int left, int right, bool pointerKeys) => pointerKeys ? (uint)left < (uint)right : left < right;

    private static unsafe byte* RbFind(void* tree, int key, bool pointerKeys)
    {
        byte* head = (byte*)*(int*)((byte*)tree + 4);
        byte* bound = head;
        // This is a lower-bound walk from the root. bound tracks the last node whose key is not
        // less than the one sought, and it stays the head if no such node exists.
        for (byte* node = RbLink(head, 4); !RbIsNil(node);)
        {
            if (RbKeyLess(*(int*)(node + 12), key, pointerKeys))
            {
                node = RbLink(node, 8);
            }
            else
            {
                bound = node;
                node = RbLink(node, 0);
            }
        }
        // The head is returned for a missing key. For example, with keys 10, 20 and 30, searching
        // 25 stops at 30, and because 25 < 30 the result is the head.
        return bound == head || RbKeyLess(key, *(int*)(bound + 12), pointerKeys) ? head : bound;
    }

    /// <summary>
    /// Increment passes forward 8 and backward 0, and decrement swaps them.
    /// </summary>
    private static unsafe byte* RbStep(byte* node, int forward, int backward)
    {
        if (RbIsNil(node))
        {
            // Stepping forward from the head stays at the head, while stepping back from it yields
            // the rightmost node, which is the last element.
            return forward == 8 ? node : RbLink(node, 8);
        }
        // With a child on the forward side, the next node is the extreme backward descendant of
        // that child.
        if (!RbIsNil(RbLink(node, forward)))
        {
            for (node = RbLink(node, forward); !RbIsNil(RbLink(node, backward));)
            {
                node = RbLink(node, backward);
            }
            return node;
        }
        byte* parent;
        // Otherwise, the walk climbs while coming from the forward side. Stepping past the last
        // element climbs to the root, whose parent is the head, so end() is returned.
        while (!RbIsNil(parent = RbLink(node, 4)) && node == RbLink(parent, forward))
        {
            node = parent;
        }
        return parent;
    }

    /// <summary>Turns node's child on side "down" into its parent; side "up" is the other one.</summary>
    private static unsafe void RbRotate(byte* head, byte* node, int down, int up)
    {
        byte* child = RbLink(node, down);
        RbSetLink(node, down, RbLink(child, up));
        if (!RbIsNil(RbLink(child, up)))
        {
            RbSetLink(RbLink(child, up), 4, node);
        }
        byte* parent = RbLink(node, 4);
        RbSetLink(child, 4, parent);
        if (parent == head)
        {
            RbSetLink(head, 4, child);
        }
        else
        {
            // Whichever of the parent's links held node is redirected to child.
            RbSetLink(parent, RbLink(parent, up) == node ? up : down, child);
        }
        RbSetLink(child, up, node);
        RbSetLink(node, 4, child);
    }

    /// <summary>Links a new node under a unique key, or returns the node that already holds it.</summary>
    private static unsafe byte* RbInsert(void* tree, byte* node, bool pointerKeys, out bool inserted)
    {
        byte* head = (byte*)*(int*)((byte*)tree + 4);
        int key = *(int*)(node + 12);
        // A present key leaves the new node unlinked and untouched, and the caller must dispose of
        // it.
        byte* found = RbFind(tree, key, pointerKeys);
        inserted = found == head;
        if (!inserted)
        {
            return found;
        }
        byte* parent = head;
        bool left = true;
        // left records the side of the last comparison, so the node hangs on that side of parent.
        for (byte* cursor = RbLink(head, 4); !RbIsNil(cursor); cursor = RbLink(cursor, left ? 0 : 8))
        {
            parent = cursor;
            left = RbKeyLess(key, *(int*)(cursor + 12), pointerKeys);
        }
        RbSetLink(node, 0, head);
        RbSetLink(node, 4, parent);
        RbSetLink(node, 8, head);
        *(sbyte*)(node + 20) = 0;
        *(sbyte*)(node + 21) = 0;
        // For an empty tree, the new node becomes the root and also the leftmost and rightmost.
        if (parent == head)
        {
            RbSetLink(head, 0, node);
            RbSetLink(head, 4, node);
            RbSetLink(head, 8, node);
        }
        else if (left)
        {
            RbSetLink(parent, 0, node);
            // The head's leftmost and rightmost links are advanced when the node extends an end of
            // the order.
            if (parent == RbLink(head, 0))
            {
                RbSetLink(head, 0, node);
            }
        }
        else
        {
            RbSetLink(parent, 8, node);
            if (parent == RbLink(head, 8))
            {
                RbSetLink(head, 8, node);
            }
        }
        for (byte* x = node; RbIsRed(RbLink(x, 4));)
        {
            byte* p = RbLink(x, 4);
            byte* g = RbLink(p, 4);
            // near is the side of the grandparent that holds p. A red uncle on the other side lets
            // the red move up to g, and the loop continues from there.
            int near = p == RbLink(g, 0) ? 0 : 8;
            int far = 8 - near;
            byte* uncle = RbLink(g, far);
            if (RbIsRed(uncle))
            {
                *(sbyte*)(p + 20) = 1;
                *(sbyte*)(uncle + 20) = 1;
                *(sbyte*)(g + 20) = 0;
                x = g;
                continue;
            }
            // When x is p's inner child, p is first rotated so x rises. For example, inserting 8
            // under red 7, which is the left child of 10 with a non-red uncle, rotates 7 and then
            // 10, leaving 8 on top with children 7 and 10.
            if (x == RbLink(p, far))
            {
                x = p;
                RbRotate(head, x, far, near);
                p = RbLink(x, 4);
            }
            *(sbyte*)(p + 20) = 1;
            *(sbyte*)(g + 20) = 0;
            RbRotate(head, g, near, far);
        }
        *(sbyte*)(RbLink(head, 4) + 20) = 1;
        *(int*)((byte*)tree + 8) += 1;
        return node;
    }

    private static unsafe byte* RbAllocateNodes(uint count)
    {
        // Nodes are 24 bytes each, and a count whose byte size would overflow throws instead of
        // wrapping.
        if (count > uint.MaxValue / 24u)
        {
            throw new OutOfMemoryException();
        }
        return (byte*)@new(count * 24u);
    }

    // std::map<ZcApDocument*, gcroot<SelectionTextInputEventHandler>>: pointer keys.
    internal static unsafe void DestroySelectionHandlerTree(std.SelectionHandlerTree* map)
    {
        // TreeErase is handed the root, which is the head's parent. The head is then freed and the
        // pointer and size fields are cleared.
        TreeErase(map, (std.SelectionHandlerTreeNodes._Node*)RbLink((byte*)*(int*)((byte*)map + 4), 4));
        TreeFreeHead((std.SelectionHandlerTreeVal*)map);
        *(int*)((byte*)map + 4) = 0;
        *(int*)((byte*)map + 8) = 0;
    }

    /// <summary>
    /// Returns the head's address for an absent document.
    /// </summary>
    internal static unsafe int SelectionHandlerTreeFindNode(std.SelectionHandlerTree* map, ZcApDocument** key) => (int)RbFind(map, *(int*)key, true);

    internal static unsafe std.SelectionHandlerTreeNodes._Node* AllocateSelectionHandlerNodes(uint count, int unused) => (std.SelectionHandlerTreeNodes._Node*)RbAllocateNodes(count);

    internal static unsafe std.SelectionHandlerIteratorBase* SelectionHandlerIteratorIncrement(std.SelectionHandlerIteratorBase* iterator)
    {
        *(int*)iterator = (int)RbStep((byte*)*(int*)iterator, 8, 0);
        return iterator;
    }

    internal static unsafe std.SelectionHandlerIteratorBase* SelectionHandlerIteratorDecrement(std.SelectionHandlerIteratorBase* iterator)
    {
        *(int*)iterator = (int)RbStep((byte*)*(int*)iterator, 0, 8);
        return iterator;
    }

    private static unsafe std.SelectionHandlerTreeNodes._Node* DocumentHandlerNode(std.SelectionHandlerTreeVal* tree, out byte* value)
    {
        // The node starts detached, with all three links on the head, red and not nil. The pair is
        // then constructed at +12 by the caller of this helper.
        byte* node = (byte*)AllocatorAllocate((std.SelectionHandlerNodeAllocator*)tree, 1u);
        byte* head = (byte*)*(int*)((byte*)tree + 4);
        RbSetLink(node, 0, head);
        RbSetLink(node, 4, head);
        RbSetLink(node, 8, head);
        *(sbyte*)(node + 20) = 0;
        *(sbyte*)(node + 21) = 0;
        value = node + 12;
        return (std.SelectionHandlerTreeNodes._Node*)node;
    }

    internal static unsafe std.SelectionHandlerTreeNodes._Node* BuildSelectionHandlerNode(std.SelectionHandlerTreeVal* tree, std.cos* value)
    {
        std.SelectionHandlerTreeNodes._Node* node = DocumentHandlerNode(tree, out byte* target);
        try
        {
            // If constructing the pair throws, the node has not been linked anywhere, so
            // deallocating it is the whole cleanup.
            ConstructValue((std.SelectionHandlerPairAllocator*)tree, (std.SelectionHandlerPair*)target, value);
        }
        catch
        {
            AllocatorDeallocate((std.SelectionHandlerNodeAllocator*)tree, node, 1u);
            throw;
        }
        return node;
    }

    internal static unsafe std.SelectionHandlerTreeNodes._Node* BuildSelectionHandlerNodeFromValue(std.SelectionHandlerTreeVal* tree, std.SelectionHandlerPair* value)
    {
        std.SelectionHandlerTreeNodes._Node* node = DocumentHandlerNode(tree, out byte* target);
        try
        {
            ConstructValue((std.SelectionHandlerPairAllocator*)tree, (std.SelectionHandlerPair*)target, value);
        }
        catch
        {
            AllocatorDeallocate((std.SelectionHandlerNodeAllocator*)tree, node, 1u);
            throw;
        }
        return node;
    }

    /// <summary>Inserts a built node; a key already present keeps its node and the new one is destroyed.</summary>
    internal static unsafe std.SelectionHandlerIterator* InsertSelectionHandlerNode(std.SelectionHandlerTree* map, std.SelectionHandlerIterator* result, std.SelectionHandlerConstIterator where, std.SelectionHandlerTreeNodes._Node* node)
    {
        // The where hint is not read, so the position comes from the key alone.
        byte* at = RbInsert(map, (byte*)node, true, out bool inserted);
        if (!inserted)
        {
            // After a duplicate, the passed node is gone, and result points at the node already
            // holding the key.
            DestroyValue((std.SelectionHandlerPairAllocator*)map, (std.SelectionHandlerPair*)((byte*)node + 12));
            AllocatorDeallocate((std.SelectionHandlerNodeAllocator*)map, node, 1u);
        }
        *(int*)result = (int)at;
        return result;
    }

    // std::map with int keys and 8-byte values (Module1.Publishing.cs).
    internal static unsafe IntMapTreeNodes._Node* IntMapTreeFindNode(IntMapTree* a, int* _Keyval) => (IntMapTreeNodes._Node*)RbFind(a, *_Keyval, false);

    internal static unsafe IntMapTreeNodes._Node* AllocateIntMapNodes(uint count, int unused) => (IntMapTreeNodes._Node*)RbAllocateNodes(count);

    internal static unsafe IntMapIteratorBase* IntMapIteratorBaseIncrement(IntMapIteratorBase* iterator)
    {
        *(int*)iterator = (int)RbStep((byte*)*(int*)iterator, 8, 0);
        return iterator;
    }

    internal static unsafe IntMapIteratorBase* IntMapIteratorBaseDecrement(IntMapIteratorBase* iterator)
    {
        *(int*)iterator = (int)RbStep((byte*)*(int*)iterator, 0, 8);
        return iterator;
    }

    internal static unsafe IntMapTreeNodes._Node* BuildIntMapNode(IntMapTreeVal* a, IntMapPair* _Val)
    {
        byte* node = (byte*)IntMapAllocateNodes((IntMapNodeAllocator*)a, 1u);
        byte* head = (byte*)*(int*)((byte*)a + 4);
        RbSetLink(node, 0, head);
        RbSetLink(node, 4, head);
        RbSetLink(node, 8, head);
        // The color and nil flag are set only after the pair is constructed, which is harmless
        // because the node is not yet in the tree.
        try
        {
            IntMapConstructValue((IntMapPairAllocator*)a, (IntMapPair*)(node + 12), _Val);
        }
        catch
        {
            IntMapDeallocateNodes((IntMapNodeAllocator*)a, (IntMapTreeNodes._Node*)node, 1u);
            throw;
        }
        *(sbyte*)(node + 20) = 0;
        *(sbyte*)(node + 21) = 0;
        return (IntMapTreeNodes._Node*)node;
    }

    internal static unsafe IntMapIterator* InsertIntMapNode(IntMapTree* a, IntMapIterator* result, IntMapConstIterator _Where, IntMapTreeNodes._Node* node)
    {
        byte* at = RbInsert(a, (byte*)node, false, out bool inserted);
        // Same duplicate handling as the selection-handler map: the new node's pair is destroyed
        // and the node is freed.
        if (!inserted)
        {
            IntMapDestroyValue((IntMapPairAllocator*)a, (IntMapPair*)((byte*)node + 12));
            IntMapDeallocateNodes((IntMapNodeAllocator*)a, node, 1u);
        }
        *(int*)result = (int)at;
        return result;
    }

    // Jig entity destruction: the DrawJig handle at +8 goes first, then the entity base.
    internal static unsafe void DestroyDrawJigRootHolder(DrawJigRootHolder* a)
    {
        DrawJigRootFree((DrawJigGcRoot*)((byte*)a + 8));
        // The holder's own address is passed as the entity, so the entity base starts at offset 0
        // of the holder.
        DestroyEntity((ZcDbEntity*)a);
    }
}
