/*
 * Provides raw-pointer helpers that let managed code work with native selection data laid out at
 * fixed byte offsets, plus a run of initializers that each set one static double to 3, 5 or 7
 * times another static field. At its core is an ordered tree of nodes mapping a document pointer
 * to a slot that holds a GCHandle to a SelectionTextInputEventHandler. Every pair built or copied
 * here allocates its own GCHandle to the shared target, so each pair owns one handle that must be
 * freed through GcRootDestroy when the pair or node goes away. Other helpers read subentity IDs
 * and resbuf values into managed types and copy or grow the native int and object-ID arrays, whose
 * headers hold a data pointer, physical length, logical length and grow length.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Runtime;

internal unsafe partial class Module1
{
    /// <summary>
    /// Result-type code that GsMarkerFromBuffer reads as a 16-bit value at offset 8 of the resbuf.
    /// </summary>
    private const short ResultTypeShort = 5003;
    /// <summary>
    /// Result-type code that GsMarkerFromBuffer reads as a 32-bit value at offset 8 of the resbuf.
    /// </summary>
    private const short ResultTypeLong = 5010;

    /// <summary>
    /// Each initializer of this shape reads its source field when called, so it must run after that
    /// source has its final value; calling it earlier stores 7 times whatever the source held then,
    /// such as 0.
    /// </summary>
    internal static void InitializeKge()
    {
        kge = kgh * 7d;
    }

    /// <summary>
    /// Scales by 3; if khh is 2.5 when this runs, khb becomes 7.5.
    /// </summary>
    internal static void InitializeKhb()
    {
        khb = khh * 3d;
    }

    internal static void InitializeKhj()
    {
        khj = khn * 3d;
    }

    /// <summary>
    /// khj, khe and khk all derive from khn, at factors 3, 5 and 7, so all three go stale together
    /// if khn changes after they are set.
    /// </summary>
    internal static void InitializeKhe()
    {
        khe = khn * 5d;
    }

    internal static void InitializeKhk()
    {
        khk = khn * 7d;
    }

    internal static void InitializeKih()
    {
        kih = kin * 3d;
    }

    internal static void InitializeKip()
    {
        kip = kit * 3d;
    }

    internal static void InitializeKik()
    {
        kik = kit * 5d;
    }

    internal static void InitializeKiq()
    {
        kiq = kit * 7d;
    }

    internal static void InitializeKjn()
    {
        kjn = kjt * 3d;
    }

    internal static void InitializeKjv()
    {
        kjv = kjz * 3d;
    }

    internal static void InitializeKjq()
    {
        kjq = kjz * 5d;
    }

    internal static void InitializeKjw()
    {
        kjw = kjz * 7d;
    }

    internal static void ReleaseJigPromptWrapper(JigPromptWrapper* wrapper)
    {
    }

    internal static void InitializeKkt()
    {
        kkt = kkz * 3d;
    }

    internal static void InitializeKlb()
    {
        klb = klf * 3d;
    }

    internal static void InitializeKkw()
    {
        kkw = klf * 5d;
    }

    internal static void InitializeKlc()
    {
        klc = klf * 7d;
    }

    internal static void InitializeKlz()
    {
        klz = kmf * 3d;
    }

    internal static void InitializeKmh()
    {
        kmh = kml * 3d;
    }

    internal static void InitializeKmc()
    {
        kmc = kml * 5d;
    }

    internal static void InitializeKmi()
    {
        kmi = kml * 7d;
    }

    internal static void InitializeKnf()
    {
        knf = knl * 3d;
    }

    internal static void InitializeKnn()
    {
        knn = knr * 3d;
    }

    internal static void InitializeKni()
    {
        kni = knr * 5d;
    }

    internal static void InitializeKno()
    {
        kno = knr * 7d;
    }

    internal static void InitializeKol()
    {
        kol = kor * 3d;
    }

    internal static void InitializeKot()
    {
        kot = kox * 3d;
    }

    internal static void InitializeKoo()
    {
        koo = kox * 5d;
    }

    internal static void InitializeKou()
    {
        kou = kox * 7d;
    }

    internal static void InitializeKpr()
    {
        kpr = kpx * 3d;
    }

    internal static void InitializeKpz()
    {
        kpz = kqd * 3d;
    }

    internal static void InitializeKpu()
    {
        kpu = kqd * 5d;
    }

    internal static void InitializeKqa()
    {
        kqa = kqd * 7d;
    }

    internal static void InitializeKqx()
    {
        kqx = krd * 3d;
    }

    internal static void InitializeKrf()
    {
        krf = krj * 3d;
    }

    internal static void InitializeKra()
    {
        kra = krj * 5d;
    }

    internal static void InitializeKrg()
    {
        krg = krj * 7d;
    }

    internal static void InitializeKsd()
    {
        ksd = ksj * 3d;
    }

    internal static void InitializeKsl()
    {
        ksl = ksp * 3d;
    }

    internal static void InitializeKsg()
    {
        ksg = ksp * 5d;
    }

    internal static void InitializeKsm()
    {
        ksm = ksp * 7d;
    }

    internal static void InitializeKtj()
    {
        ktj = ktp * 3d;
    }

    internal static void InitializeKtr()
    {
        ktr = ktv * 3d;
    }

    internal static void InitializeKtm()
    {
        ktm = ktv * 5d;
    }

    internal static void InitializeKts()
    {
        kts = ktv * 7d;
    }

    /// <summary>
    /// Clears the three 32-bit fields of the subentity ID (type at 0, index at 4, class pointer at
    /// 8), the layout that SubentType, SubentIndex, SubentClass and GetSubEntityId read back.
    /// </summary>
    internal static ZcDbSubentId* SubentIdInit(ZcDbSubentId* subentId)
    {
        *(int*)subentId = 0;
        *(int*)((byte*)subentId + 4) = 0;
        *(int*)((byte*)subentId + 8) = 0;
        // Returns the same pointer so the call can be chained like a constructor.
        return subentId;
    }

    internal static void InitializeKup()
    {
        kup = kuv * 3d;
    }

    internal static void InitializeKux()
    {
        kux = kvb * 3d;
    }

    internal static void InitializeKus()
    {
        kus = kvb * 5d;
    }

    internal static void InitializeKuy()
    {
        kuy = kvb * 7d;
    }

    internal static void zcutDelBuffer(sbyte** pString)
    {
        // Casts the char-pointer address to a generic pointer address and forwards it to the
        // untyped zcutDelBuffer overload, which is the one doing the work.
        zcutDelBuffer((void**)pString);
    }

    internal static char* ZcStringChars(ZcString* text)
    {
        // Hands back the character buffer of the native string from ZcStringBuffer; the pointer
        // points into the string's own storage.
        return ZcStringBuffer(text);
    }

    internal static void InitializeKvx()
    {
        kvx = kwd * 3d;
    }

    internal static void InitializeKwf()
    {
        kwf = kwj * 3d;
    }

    internal static void InitializeKwa()
    {
        kwa = kwj * 5d;
    }

    internal static void InitializeKwg()
    {
        kwg = kwj * 7d;
    }

    internal static void InitializeKxd()
    {
        kxd = kxj * 3d;
    }

    internal static void InitializeKxl()
    {
        kxl = kxp * 3d;
    }

    internal static void InitializeKxg()
    {
        kxg = kxp * 5d;
    }

    internal static void InitializeKxm()
    {
        kxm = kxp * 7d;
    }

    internal static void InitializeKyl()
    {
        kyl = kyr * 3d;
    }

    internal static void InitializeKyt()
    {
        kyt = kyx * 3d;
    }

    internal static void InitializeKyo()
    {
        kyo = kyx * 5d;
    }

    internal static void InitializeKyu()
    {
        kyu = kyx * 7d;
    }

    internal static void MapDestroy(std.SelectionHandlerMap* map)
    {
        // The map and its tree share one address, so the cast lets DestroySelectionHandlerTree
        // tear down the nodes and handles behind the map.
        DestroySelectionHandlerTree((std.SelectionHandlerTree*)map);
    }

    /// <summary>
    /// Roots the handler in a new normal GCHandle and stores the handle value as a 32-bit int in
    /// the root's first four bytes; that handle stays allocated until GcRootDestroy frees it.
    /// </summary>
    internal static SelectionTextInputHandlerGcRoot* GcRootConstruct(SelectionTextInputHandlerGcRoot* root, SelectionTextInputEventHandler handler)
    {
        IntPtr handle = GCHandle.ToIntPtr(GCHandle.Alloc(handler));
        *(int*)root = (int)handle.ToPointer();
        return root;
    }

    [System.Diagnostics.DebuggerStepThrough]
    [SecurityCritical]
    internal static void GcRootDestroy(SelectionTextInputHandlerGcRoot* root)
    {
        // Rebuilds the GCHandle from the stored int and frees it, which releases the handler for
        // collection.
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(int*)root));
        // After Free the stored value no longer names a live handle; zeroing the slot means a
        // later FromIntPtr on this root gets zero, which GCHandle.FromIntPtr rejects with an
        // exception.
        handle.Free();
        *(int*)root = 0;
    }

    /// <summary>
    /// Retargets the existing handle in place instead of allocating a new one, so the root keeps
    /// the same handle value and no handle is created or freed.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [SecurityCritical]
    internal static SelectionTextInputHandlerGcRoot* GcRootAssign(SelectionTextInputHandlerGcRoot* root, SelectionTextInputEventHandler handler)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(int*)root));
        handle.Target = handler;
        return root;
    }

    internal static SelectionTextInputHandlerGcRoot* GcRootAssign(SelectionTextInputHandlerGcRoot* root, SelectionTextInputHandlerGcRoot* other)
    {
        // Reads the other root's handler first, so both roots end up pointing at one handler
        // object while each keeps its own separate handle.
        SelectionTextInputEventHandler handler = GcRootGetTarget(other);
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(int*)root));
        handle.Target = handler;
        return root;
    }

    [SecuritySafeCritical]
    internal static SelectionTextInputEventHandler GcRootGetTarget(SelectionTextInputHandlerGcRoot* root)
    {
        GCHandle handle = GCHandle.FromIntPtr(new IntPtr(*(int*)root));
        // The cast fails with InvalidCastException if the handle targets something other than a
        // SelectionTextInputEventHandler; a null target comes back as null.
        return (SelectionTextInputEventHandler)handle.Target;
    }

    internal static void DestroyPair(std.cos* pair)
    {
        // In every pair layout the key pointer sits at offset 0 and the handle slot at offset 4,
        // so destroying a pair means freeing only that handle; the key is not freed.
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)pair + 4));
    }

    internal static void DestroyPair(std.SelectionHandlerPair* pair)
    {
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)pair + 4));
    }

    internal static void DestroyPair(std.cou* pair)
    {
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)pair + 4));
    }

    internal static void DestroyPair(std.cov* pair)
    {
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)pair + 4));
    }

    /// <summary>
    /// The end iterator is the tree's head node, whose pointer is stored at offset 4 of the map.
    /// </summary>
    internal static std.SelectionHandlerIterator* MapEnd(std.SelectionHandlerTree* map, std.SelectionHandlerIterator* result)
    {
        *(int*)result = *(int*)((byte*)map + 4);
        return result;
    }

    /// <summary>
    /// Stores the node that SelectionHandlerTreeFindNode returns for the given document key as the
    /// iterator's single 32-bit field.
    /// </summary>
    internal static std.SelectionHandlerIterator* MapFind(std.SelectionHandlerTree* map, std.SelectionHandlerIterator* result, ZcApDocument** key)
    {
        *(int*)result = SelectionHandlerTreeFindNode(map, key);
        return result;
    }

    internal static void TreeFreeHead(std.SelectionHandlerTreeVal* tree)
    {
        // Frees the head node whose pointer sits at offset 4 of the tree; the other nodes must
        // already be gone, because this frees only the head.
        delete((void*)(*(int*)((byte*)tree + 4)));
    }

    internal static ZcApDocument** NodeKey(std.SelectionHandlerTreeNodes._Node* node)
    {
        // A node holds three links at offsets 0, 4 and 8, so its pair starts at offset 12, with
        // the document key first.
        return (ZcApDocument**)((byte*)node + 12);
    }

    internal static std.SelectionHandlerPairAllocator* AllocatorInit(std.SelectionHandlerPairAllocator* allocator)
    {
        return allocator;
    }

    [SecuritySafeCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static SelectionTextInputHandlerGcRoot* GcRootConstruct(SelectionTextInputHandlerGcRoot* root)
    {
        // Creates a root whose handle already exists but targets null, so later GcRootAssign calls
        // can retarget it without allocating.
        IntPtr handle = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *(int*)root = (int)handle.ToPointer();
        return root;
    }

    internal static std.SelectionHandlerPair* IteratorValue(std.SelectionHandlerIterator* iterator)
    {
        // The iterator's first int is a node address; adding 12 skips the left, parent and right
        // links to reach the stored pair.
        return (std.SelectionHandlerPair*)(*(int*)iterator + 12);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IteratorEquals(std.SelectionHandlerConstIterator* iterator, std.SelectionHandlerConstIterator* other)
    {
        // Two iterators are equal exactly when they name the same node address, with no check of
        // the tree they belong to.
        return *(int*)iterator == *(int*)other;
    }

    internal static std.SelectionHandlerTreeNodes._Node* IteratorNode(std.SelectionHandlerIteratorBase* iterator)
    {
        return (std.SelectionHandlerTreeNodes._Node*)(*(int*)iterator);
    }

    /// <summary>
    /// Copies the key pointer and allocates a fresh GCHandle to the value's current target, so the
    /// pair and the caller's root each own a separate handle to the same handler.
    /// </summary>
    internal static std.cos* PairInitFromValues(std.cos* pair, ZcApDocument** key, SelectionTextInputHandlerGcRoot* value)
    {
        *(int*)pair = *(int*)key;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)value));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    internal static std.SelectionHandlerPair* PairInitFromValues(std.SelectionHandlerPair* pair, ZcApDocument** key, SelectionTextInputHandlerGcRoot* value)
    {
        *(int*)pair = *(int*)key;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)value));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    /// <summary>
    /// Same offset-12 step as IteratorValue, taken from a node pointer directly.
    /// </summary>
    internal static std.SelectionHandlerPair* NodeValue(std.SelectionHandlerTreeNodes._Node* node)
    {
        return (std.SelectionHandlerPair*)((byte*)node + 12);
    }

    [SpecialName]
    internal static std.SelectionHandlerPairAllocator* AllocatorCopy(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPairAllocator* other)
    {
        return allocator;
    }

    internal static void AllocatorDeallocate(std.SelectionHandlerNodeAllocator* allocator, std.SelectionHandlerTreeNodes._Node* node, uint count)
    {
        // Frees the single node; the count argument is not read, so this releases exactly one node
        // however many were requested.
        delete((void*)node);
    }

    /// <summary>
    /// An iterator is just the node pointer; the tree argument is not stored.
    /// </summary>
    internal static std.SelectionHandlerIterator* IteratorInit(std.SelectionHandlerIterator* iterator, std.SelectionHandlerTreeNodes._Node* node, std.SelectionHandlerTreeVal* tree)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static std.SelectionHandlerPair* IteratorValue(std.SelectionHandlerConstIterator* iterator)
    {
        return (std.SelectionHandlerPair*)(*(int*)iterator + 12);
    }

    internal static std.cou* PairInitFromValues(std.cou* pair, ZcApDocument** key, SelectionTextInputHandlerGcRoot* value)
    {
        *(int*)pair = *(int*)key;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)value));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    internal static std.cov* PairInitFromValues(std.cov* pair, ZcApDocument** key, SelectionTextInputHandlerGcRoot* value)
    {
        *(int*)pair = *(int*)key;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)value));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    internal static std.SelectionHandlerTreeNodes._Node** TreeLeftmost(std.SelectionHandlerTree* map)
    {
        // Returns the head node's offset-0 link (the same slot NodeLeft reads), where the tree
        // keeps its leftmost node.
        return (std.SelectionHandlerTreeNodes._Node**)(*(int*)((byte*)map + 4));
    }

    internal static std.SelectionHandlerTreeNodes._Node** TreeRoot(std.SelectionHandlerTree* map)
    {
        // Returns the head node's offset-4 link, the slot NodeParent reads, which the tree uses as
        // its root.
        return (std.SelectionHandlerTreeNodes._Node**)(*(int*)((byte*)map + 4) + 4);
    }

    internal static sbyte* NodeColor(std.SelectionHandlerTreeNodes._Node* node)
    {
        // Byte at offset 20 holds the node's colour.
        return (sbyte*)((byte*)node + 20);
    }

    internal static sbyte* NodeIsNil(std.SelectionHandlerTreeNodes._Node* node)
    {
        // Byte at offset 21 is nonzero for the head, or sentinel, node; TreeErase stops when it
        // reaches such a node.
        return (sbyte*)((byte*)node + 21);
    }

    internal static std.SelectionHandlerTreeNodes._Node** NodeLeft(std.SelectionHandlerTreeNodes._Node* node)
    {
        return (std.SelectionHandlerTreeNodes._Node**)node;
    }

    internal static std.SelectionHandlerTreeNodes._Node** NodeParent(std.SelectionHandlerTreeNodes._Node* node)
    {
        return (std.SelectionHandlerTreeNodes._Node**)((byte*)node + 4);
    }

    internal static std.SelectionHandlerTreeNodes._Node** NodeRight(std.SelectionHandlerTreeNodes._Node* node)
    {
        return (std.SelectionHandlerTreeNodes._Node**)((byte*)node + 8);
    }

    internal static std.SelectionHandlerTreeNodes* TreeValInit(std.SelectionHandlerTreeNodes* tree, std.SelectionHandlerKeyLess* traits, std.SelectionHandlerPairAllocator* allocator)
    {
        return tree;
    }

    internal static std.SelectionHandlerTreeNodes._Node* AllocatorAllocate(std.SelectionHandlerNodeAllocator* allocator, uint count)
    {
        // Passes the requested count to AllocateSelectionHandlerNodes with a second argument of 0.
        return AllocateSelectionHandlerNodes(count, 0);
    }

    [SpecialName]
    internal static SelectionTextInputHandlerGcRoot* GcRootCopyConstruct(SelectionTextInputHandlerGcRoot* root, SelectionTextInputHandlerGcRoot* other)
    {
        // A copy gets its own new GCHandle to the same handler, so copy and original must each be
        // destroyed once.
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)other));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)root = (int)copy.ToPointer();
        return root;
    }

    internal static std.SelectionHandlerConstIterator* IteratorInit(std.SelectionHandlerConstIterator* iterator, std.SelectionHandlerTreeNodes._Node* node, std.SelectionHandlerTreeVal* tree)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IteratorNotEquals(std.SelectionHandlerConstIterator* iterator, std.SelectionHandlerConstIterator* other)
    {
        return *(int*)iterator != *(int*)other;
    }

    /// <summary>
    /// Erases one subtree: it recurses into each node's right child, then frees the node and moves
    /// left, walking the left spine in a loop so recursion depth follows right links only. Example:
    /// for a root with left child L and right child R, R's subtree is erased first, then the root,
    /// then R-free L's own right subtree and L itself, stopping when L's left link reaches the head
    /// node.
    /// </summary>
    internal static void TreeErase(std.SelectionHandlerTree* map, std.SelectionHandlerTreeNodes._Node* rootNode)
    {
        std.SelectionHandlerTreeNodes._Node* next = rootNode;
        // Calling this on the head node does nothing, so passing an empty tree's root is harmless.
        if (*(sbyte*)((byte*)rootNode + 21) == 0)
        {
            std.SelectionHandlerTree* allocator = (std.SelectionHandlerTree*)((byte*)map + 13);
            do
            {
                TreeErase(map, (std.SelectionHandlerTreeNodes._Node*)(*(int*)((byte*)next + 8)));
                // The left link is read before the node is freed, since it cannot be read from
                // freed memory.
                next = (std.SelectionHandlerTreeNodes._Node*)(*(int*)next);
                // Frees the pair's GCHandle before the node's memory, so the handler is released
                // along with the node.
                DestroyValue((std.SelectionHandlerPairAllocator*)allocator, (std.SelectionHandlerPair*)((byte*)rootNode + 12));
                delete((void*)rootNode);
                rootNode = next;
            }
            while (*(sbyte*)((byte*)next + 21) == 0);
        }
    }

    internal static std.SelectionHandlerTreeNodes._Node** TreeRightmost(std.SelectionHandlerTree* map)
    {
        // Returns the head node's offset-8 link, the slot NodeRight reads, where the tree keeps
        // its rightmost node.
        return (std.SelectionHandlerTreeNodes._Node**)(*(int*)((byte*)map + 4) + 8);
    }

    internal static std.SelectionHandlerMapTraits* TreeTraitsInit(std.SelectionHandlerMapTraits* traits, std.SelectionHandlerKeyLess comparer)
    {
        return traits;
    }

    internal static std.SelectionHandlerConstIterator* IteratorWrap(std.SelectionHandlerConstIterator* iterator)
    {
        // Steps the iterator in place through SelectionHandlerIteratorDecrement and returns the
        // same pointer, so the caller sees the moved iterator.
        SelectionHandlerIteratorDecrement((std.SelectionHandlerIteratorBase*)iterator);
        return iterator;
    }

    internal static std.SelectionHandlerIteratorBase* IteratorInit(std.SelectionHandlerIteratorBase* iterator, std.SelectionHandlerTreeNodes._Node* node, std.SelectionHandlerTreeVal* tree)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static ZcApDocument** ForwardKey(ZcApDocument** key)
    {
        return key;
    }

    internal static std.SelectionHandlerIterator* MapInsertAt(std.SelectionHandlerTree* map, std.SelectionHandlerIterator* result, std.SelectionHandlerConstIterator where, std.cos* value)
    {
        // Builds a node holding a copy of the value, which allocates a new GCHandle, and then lets
        // InsertSelectionHandlerNode place it using the hint iterator; the resulting iterator is
        // written into result.
        InsertSelectionHandlerNode(map, result, where, BuildSelectionHandlerNode((std.SelectionHandlerTreeVal*)map, value));
        return result;
    }

    internal static std.SelectionHandlerIterator* MapInsertAt(std.SelectionHandlerTree* map, std.SelectionHandlerIterator* result, std.SelectionHandlerConstIterator where, std.SelectionHandlerPair* value)
    {
        InsertSelectionHandlerNode(map, result, where, BuildSelectionHandlerNodeFromValue((std.SelectionHandlerTreeVal*)map, value));
        return result;
    }

    internal static ZcApDocument** KeyOf(std.SelectionHandlerPair* value)
    {
        // The key is the first field of the pair, so the pair's address is also the key's address.
        return (ZcApDocument**)value;
    }

    internal static SelectionTextInputHandlerGcRoot* ForwardHandle(SelectionTextInputHandlerGcRoot* handle)
    {
        return handle;
    }

    internal static std.SelectionHandlerPair* ForwardValue(std.SelectionHandlerPair* value)
    {
        return value;
    }

    internal static void DestroyValue(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPair* target)
    {
        // Only the handle at offset 4 is released; the allocator argument plays no part.
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)target + 4));
    }

    internal static std.SelectionHandlerNodeAllocator* NodeAllocatorInit(std.SelectionHandlerNodeAllocator* allocator, std.SelectionHandlerPairAllocator* other)
    {
        return allocator;
    }

    internal static void AllocatorDestroy(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPair* target)
    {
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)target + 4));
    }

    internal static uint MapSize(std.SelectionHandlerTree* map)
    {
        // The element count is stored at offset 8 of the map.
        return (uint)(*(int*)((byte*)map + 8));
    }

    internal static std.SelectionHandlerConstIterator* IteratorInit(std.SelectionHandlerConstIterator* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static std.SelectionHandlerConstIterator* IteratorBaseInit(std.SelectionHandlerConstIterator* iterator)
    {
        // Moves the iterator forward in place through SelectionHandlerIteratorIncrement.
        SelectionHandlerIteratorIncrement((std.SelectionHandlerIteratorBase*)iterator);
        return iterator;
    }

    internal static uint MapMaxSize(std.SelectionHandlerTree* map)
    {
        // A fixed constant, the same for every map and independent of its contents.
        return 536870911u;
    }

    internal static std.SelectionHandlerIterator* IteratorBaseInit(std.SelectionHandlerIterator* iterator)
    {
        SelectionHandlerIteratorIncrement((std.SelectionHandlerIteratorBase*)iterator);
        return iterator;
    }

    internal static std.SelectionHandlerIteratorBase* IteratorInit(std.SelectionHandlerIteratorBase* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static uint AllocatorMaxSize(std.SelectionHandlerPairAllocator* allocator)
    {
        return 536870911u;
    }

    internal static std.cos* ForwardPair(std.cos* pair)
    {
        return pair;
    }

    internal static std.SelectionHandlerPair* MoveValue(std.SelectionHandlerPair* value)
    {
        return value;
    }

    internal static void DestroyValueAt(std.SelectionHandlerPair* target)
    {
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)target + 4));
    }

    internal static std.SelectionHandlerIterator* ForwardIterator(std.SelectionHandlerIterator* iterator)
    {
        return iterator;
    }

    /// <summary>
    /// Always frees the pair's handle; bit 1 of flags also frees the pair's own storage. Example:
    /// flags 1 frees both, flags 0 only the handle; the returned pointer is the same in both cases
    /// and must not be used after a free.
    /// </summary>
    internal static void* PairDeletingDestroy(std.SelectionHandlerPair* pair, uint flags)
    {
        GcRootDestroy((SelectionTextInputHandlerGcRoot*)((byte*)pair + 4));
        if ((flags & 1u) != 0u)
        {
            delete((void*)pair);
        }
        return (void*)pair;
    }

    /// <summary>
    /// Copy-constructs a pair at target. A null target skips the copy and still counts as success,
    /// and if PairCopy throws, the finally block calls delete on the placement address before the
    /// exception continues upward.
    /// </summary>
    internal static void ConstructValue(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPair* target, std.cos* source)
    {
        std.SelectionHandlerPair* place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                PairCopy(target, source);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                // Runs only on the exception path, because constructed is set just after the copy
                // returns.
                delete((void*)place, (void*)target);
            }
        }
    }

    internal static void ConstructValue(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPair* target, std.SelectionHandlerPair* source)
    {
        std.SelectionHandlerPair* place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                PairCopy(target, source);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)place, (void*)target);
            }
        }
    }

    internal static std.SelectionHandlerIterator* MoveIterator(std.SelectionHandlerIterator* iterator)
    {
        return iterator;
    }

    /// <summary>
    /// Same guarded placement copy as ConstructValue, taking a pair as its source.
    /// </summary>
    internal static void AllocatorConstruct(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPair* target, std.SelectionHandlerPair* value)
    {
        std.SelectionHandlerPair* place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                PairCopy(target, value);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)place, (void*)target);
            }
        }
    }

    internal static void AllocatorConstruct(std.SelectionHandlerPairAllocator* allocator, std.SelectionHandlerPair* target, std.cos* value)
    {
        std.SelectionHandlerPair* place = target;
        bool constructed = false;
        try
        {
            if (target != null)
            {
                PairCopy(target, value);
            }
            constructed = true;
        }
        finally
        {
            if (!constructed)
            {
                delete((void*)place, (void*)target);
            }
        }
    }

    internal static std.SelectionHandlerPair* PairCopy(std.SelectionHandlerPair* pair, std.SelectionHandlerPair* other)
    {
        *(int*)pair = *(int*)other;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)((byte*)other + 4)));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    internal static std.cov* PairInitForwarded(std.cov* pair, ZcApDocument** key, SelectionTextInputHandlerGcRoot* value)
    {
        *(int*)pair = *(int*)key;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)value));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    /// <summary>
    /// Same as the pair overload; the source has the same key-then-handle layout at offsets 0 and
    /// 4.
    /// </summary>
    internal static std.SelectionHandlerPair* PairCopy(std.SelectionHandlerPair* pair, std.cos* other)
    {
        *(int*)pair = *(int*)other;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)((byte*)other + 4)));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    internal static SelectionTextInputHandlerGcRoot* MoveHandle(SelectionTextInputHandlerGcRoot* handle)
    {
        return handle;
    }

    internal static ZcApDocument** MoveKey(ZcApDocument** key)
    {
        return key;
    }

    /// <summary>
    /// Despite the name this still allocates a new handle and leaves the source root's handle in
    /// place, so both remain to be freed.
    /// </summary>
    internal static std.cov* PairInitMoved(std.cov* pair, ZcApDocument** key, SelectionTextInputHandlerGcRoot* value)
    {
        *(int*)pair = *(int*)key;
        GCHandle source = GCHandle.FromIntPtr(new IntPtr(*(int*)value));
        IntPtr copy = GCHandle.ToIntPtr(GCHandle.Alloc(source.Target));
        *(int*)((byte*)pair + 4) = (int)copy.ToPointer();
        return pair;
    }

    /// <summary>
    /// Same pattern as the other initializers, reading lab at call time; lab must already be set.
    /// </summary>
    internal static void InitializeKzv()
    {
        kzv = lab * 3d;
    }

    internal static void InitializeLad()
    {
        lad = lah * 3d;
    }

    internal static void InitializeKzy()
    {
        kzy = lah * 5d;
    }

    internal static void InitializeLae()
    {
        lae = lah * 7d;
    }

    internal static void InitializeLbb()
    {
        lbb = lbh * 3d;
    }

    internal static void InitializeLbj()
    {
        lbj = lbn * 3d;
    }

    internal static void InitializeLbe()
    {
        lbe = lbn * 5d;
    }

    internal static void InitializeLbk()
    {
        lbk = lbn * 7d;
    }

    internal static void InitializeLch()
    {
        lch = lcn * 3d;
    }

    internal static void InitializeLcp()
    {
        lcp = lct * 3d;
    }

    internal static void InitializeLck()
    {
        lck = lct * 5d;
    }

    internal static void InitializeLcq()
    {
        lcq = lct * 7d;
    }

    internal static void InitializeLdn()
    {
        ldn = ldt * 3d;
    }

    internal static void InitializeLdv()
    {
        ldv = ldz * 3d;
    }

    internal static void InitializeLdq()
    {
        ldq = ldz * 5d;
    }

    internal static void InitializeLdw()
    {
        ldw = ldz * 7d;
    }

    /// <summary>
    /// Clears the wrapped resbuf pointer so ResbufRelease sees nothing to release.
    /// </summary>
    internal static Resbuf* ResbufInit(Resbuf* wrapper)
    {
        *(int*)wrapper = 0;
        return wrapper;
    }

    internal static void ResbufRelease(Resbuf* wrapper)
    {
        // A zero pointer means nothing is held, so the release call and its status check are
        // skipped.
        uint buffer = (uint)(*(int*)wrapper);
        if (buffer != 0u)
        {
            // CheckZds inspects the status returned by zcutRelRb; the wrapper's pointer is not
            // cleared afterward.
            Interop.CheckZds(zcutRelRb((resbuf*)buffer));
        }
    }

    internal static uint SubentType(ZcDbSubentId* subentId)
    {
        // Reads the type field at offset 0 as unsigned; GetSubEntityId reads the same field as a
        // signed int.
        return (uint)(*(int*)subentId);
    }

    internal static int SubentIndex(ZcDbSubentId* subentId)
    {
        return *(int*)((byte*)subentId + 4);
    }

    internal static ZcRxClass* SubentClass(ZcDbSubentId* subentId)
    {
        // The class pointer at offset 8 is used only when the type is SubentityType.Class.
        return (ZcRxClass*)(*(int*)((byte*)subentId + 8));
    }

    internal static NativeObjectIdArray* FullPathObjectIds(ZcDbFullSubentPath* path)
    {
        // The object-ID array header sits at the start of the full path, so the path's address
        // also serves as the array's address.
        return (NativeObjectIdArray*)path;
    }

    internal static ZcDbSubentId* FullPathSubentId(ZcDbFullSubentPath* path)
    {
        // The subentity ID follows the 16-byte array header (data pointer and three lengths) at
        // offset 16.
        return (ZcDbSubentId*)((byte*)path + 16);
    }

    /// <summary>
    /// Reads lfa when called; leu tracks lfa only if this runs after lfa is final.
    /// </summary>
    internal static void InitializeLeu()
    {
        leu = lfa * 3d;
    }

    internal static void InitializeLfc()
    {
        lfc = lfg * 3d;
    }

    internal static void InitializeLex()
    {
        lex = lfg * 5d;
    }

    internal static void InitializeLfd()
    {
        lfd = lfg * 7d;
    }

    internal static SubentityId GetSubEntityId(ZcDbSubentId* locSubId)
    {
        int type = *(int*)locSubId;
        // Class-typed IDs carry a class pointer that needs a managed wrapper; every other type is
        // rebuilt from type and index alone.
        if (type == (int)SubentityType.Class)
        {
            // Wraps the native class pointer at offset 8 in a managed RXClass through
            // RXObject.Create, passing false.
            RXClass rxClass = (RXClass)RXObject.Create(new IntPtr(*(int*)((byte*)locSubId + 8)), false);
            IntPtr classIndex = new IntPtr(*(int*)((byte*)locSubId + 4));
            return new SubentityId(rxClass, classIndex);
        }
        IntPtr index = new IntPtr(*(int*)((byte*)locSubId + 4));
        // Any other type value, including ones with no named SubentityType member, is cast through
        // unchanged.
        return new SubentityId((SubentityType)type, index);
    }

    internal static IntPtr GsMarkerFromBuffer(resbuf* buffer)
    {
        // The result-type code is a 16-bit field at offset 4, and the value starts at offset 8.
        int resultType = *(short*)((byte*)buffer + 4);
        switch (resultType)
        {
            case ResultTypeShort:
                // The 16-bit value is sign-extended, so a stored -2 gives IntPtr(-2).
                return new IntPtr((int)(*(short*)((byte*)buffer + 8)));
            case ResultTypeLong:
                return new IntPtr(*(int*)((byte*)buffer + 8));
        }
        // Any other result-type code is rejected with status 51; IntPtr.Zero is returned only if
        // that call returns.
        Interop.ThrowExceptionForErrorStatus(51);
        return IntPtr.Zero;
    }

    [SpecialName]
    internal static NativeObjectIdArray* ObjectIdArrayCopy(NativeObjectIdArray* array, NativeObjectIdArray* source)
    {
        *(int*)array = 0;
        *(int*)((byte*)array + 4) = *(int*)((byte*)source + 4);
        *(int*)((byte*)array + 8) = *(int*)((byte*)source + 8);
        *(int*)((byte*)array + 12) = *(int*)((byte*)source + 12);
        // With no logical elements the physical length is dropped to 0. Example: physical 10,
        // logical 0 leaves physical 0, which skips the allocation below.
        if (*(int*)((byte*)array + 8) <= 0)
        {
            *(int*)((byte*)array + 4) = 0;
        }
        // The copy runs only if there is storage to fill and NativeObjectIdArrayAllocate succeeds. Otherwise the array
        // keeps its copied lengths with a null data pointer.
        if (*(int*)((byte*)array + 4) > 0 && NativeObjectIdArrayAllocate(array))
        {
            // Elements are 4 bytes each, hence the shifts by 2. Example: physical 8 and logical 3
            // copy 12 bytes into a destination sized for 32.
            uint logicalLength = (uint)(*(int*)((byte*)array + 8));
            ZcDbObjectId* from = (ZcDbObjectId*)(*(int*)source);
            uint physicalLength = (uint)(*(int*)((byte*)array + 4));
            ZcDbObjectId* to = (ZcDbObjectId*)(*(int*)array);
            if (logicalLength > 0u)
            {
                // The destination size comes from the physical length and the byte count from the
                // logical length, so memcpy_s copies only the used elements.
                memcpy_s((void*)to, physicalLength << 2, (void*)from, logicalLength << 2);
            }
        }
        return array;
    }

    /// <summary>
    /// Same scaled-field pattern; lgg must hold its value before this runs.
    /// </summary>
    internal static void InitializeLga()
    {
        lga = lgg * 3d;
    }

    internal static void InitializeLgi()
    {
        lgi = lgm * 3d;
    }

    internal static void InitializeLgd()
    {
        lgd = lgm * 5d;
    }

    internal static void InitializeLgj()
    {
        lgj = lgm * 7d;
    }

    internal static void InitializeLhg()
    {
        lhg = lhm * 3d;
    }

    internal static void InitializeLho()
    {
        lho = lhs * 3d;
    }

    internal static void InitializeLhj()
    {
        lhj = lhs * 5d;
    }

    internal static void InitializeLhp()
    {
        lhp = lhs * 7d;
    }

    internal static void InitializeLim()
    {
        lim = lis * 3d;
    }

    internal static void InitializeLiu()
    {
        liu = liy * 3d;
    }

    internal static void InitializeLip()
    {
        lip = liy * 5d;
    }

    internal static void InitializeLiv()
    {
        liv = liy * 7d;
    }

    internal static void InitializeLjs()
    {
        ljs = ljy * 3d;
    }

    internal static void InitializeLka()
    {
        lka = lke * 3d;
    }

    internal static void InitializeLjv()
    {
        ljv = lke * 5d;
    }

    internal static void InitializeLkb()
    {
        lkb = lke * 7d;
    }

    /// <summary>
    /// The storage pointer is cleared before IntArrayAllocate runs, so a zero physical length leaves the array
    /// empty with no buffer.
    /// </summary>
    internal static NativeIntArray* IntArrayInit(NativeIntArray* array, int initPhysicalLength, int initGrowLength)
    {
        *(int*)array = 0;
        *(int*)((byte*)array + 4) = initPhysicalLength;
        *(int*)((byte*)array + 8) = 0;
        *(int*)((byte*)array + 12) = initGrowLength;
        if (initPhysicalLength > 0)
        {
            IntArrayAllocate(array);
        }
        return array;
    }

    internal static void IntArrayRelease(NativeIntArray* array)
    {
        // Passes the data pointer and physical length to IntArrayFreeBuffer; the header fields are
        // not reset here.
        IntArrayFreeBuffer(array, (int*)*(int*)array, (uint)(*(int*)((byte*)array + 4)));
    }

    internal static int IntArrayAppend(NativeIntArray* array, int* value)
    {
        // Inserts at index equal to the current logical length, which puts the value after the
        // last element.
        IntArrayInsertAt(array, *(int*)((byte*)array + 8), value);
        // Returns the logical length after the insert minus one. Example: length 4 before, 5
        // after, returns 4, the new element's index, provided the insert grew the length by one.
        return *(int*)((byte*)array + 8) - 1;
    }

    internal static int IntArrayLength(NativeIntArray* array)
    {
        // Logical length, not capacity; capacity is at offset 4.
        return *(int*)((byte*)array + 8);
    }

    internal static int IntArrayListAppend(NativeSubIntArray* list, NativeIntArray* value)
    {
        // Same append-at-end pattern as IntArrayAppend, inserting a whole int array into the list.
        SubIntArrayInsertAt(list, *(int*)((byte*)list + 8), value);
        return *(int*)((byte*)list + 8) - 1;
    }

    internal static int IntArrayListLength(NativeSubIntArray* list)
    {
        // The list header puts its logical length at offset 8, as the int array does.
        return *(int*)((byte*)list + 8);
    }

    /// <summary>
    /// Same layout and copy rules as ObjectIdArrayCopy, applied to an int array with IntArrayAllocate as the
    /// allocator.
    /// </summary>
    [SpecialName]
    internal static NativeIntArray* IntArrayCopy(NativeIntArray* array, NativeIntArray* source)
    {
        *(int*)array = 0;
        *(int*)((byte*)array + 4) = *(int*)((byte*)source + 4);
        *(int*)((byte*)array + 8) = *(int*)((byte*)source + 8);
        *(int*)((byte*)array + 12) = *(int*)((byte*)source + 12);
        // As in ObjectIdArrayCopy, an empty source yields a copy with physical length 0 and no
        // buffer even when the source had capacity.
        if (*(int*)((byte*)array + 8) <= 0)
        {
            *(int*)((byte*)array + 4) = 0;
        }
        if (*(int*)((byte*)array + 4) > 0 && IntArrayAllocate(array))
        {
            uint logicalLength = (uint)(*(int*)((byte*)array + 8));
            int* from = (int*)(*(int*)source);
            uint physicalLength = (uint)(*(int*)((byte*)array + 4));
            int* to = (int*)(*(int*)array);
            if (logicalLength > 0u)
            {
                // Copies logical-length times 4 bytes into a buffer of physical-length times 4.
                // Example: logical 2, physical 5 copies 8 bytes into 20.
                memcpy_s((void*)to, physicalLength << 2, (void*)from, logicalLength << 2);
            }
        }
        return array;
    }
}
