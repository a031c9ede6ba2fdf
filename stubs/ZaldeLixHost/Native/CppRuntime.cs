// Stand-in for the C++ runtime (std) and ATL template types that the API's native helpers name
// (not rebuilt here): opaque blocks whose layout the helpers address by byte offsets.
#pragma warning disable CS0169
using System;

namespace std
{
    public unsafe struct DocumentConstIterator { private fixed byte data[32]; }
    public unsafe struct DocumentEntry { private fixed byte data[32]; }
    public unsafe struct DocumentIterator { private fixed byte data[32]; }
    public unsafe struct DocumentIteratorRange { private fixed byte data[32]; }
    public unsafe struct DocumentMap { private fixed byte data[32]; }
    public unsafe struct DocumentNodeAllocator { private fixed byte data[32]; }
    public unsafe struct DocumentNodeHolder { private fixed byte data[32]; }
    public unsafe struct DocumentPair { private fixed byte data[32]; }
    public unsafe struct DocumentPairAllocator { private fixed byte data[32]; }
    public unsafe struct DocumentPtrLess { private fixed byte data[32]; }
    public unsafe struct DocumentTree { private fixed byte data[32]; }
    public unsafe struct DocumentTreeVal { private fixed byte data[32]; }
    public unsafe struct XmlAttributeAllocator { private fixed byte data[32]; }
    /// <summary>
    /// Holds 32 bytes here, whereas the C++ library's _Container_base0 is an empty class with no
    /// data members.
    /// </summary>
    public unsafe struct _Container_base0 { private fixed byte data[32]; }
    /// <summary>
    /// The C++ library's tag of this name is likewise an empty class, but here it holds 32 bytes.
    /// </summary>
    public unsafe struct _Nonscalar_ptr_iterator_tag { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerConstIterator { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerMap { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerTree { private fixed byte data[32]; }
    public unsafe struct cos { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerPair { private fixed byte data[32]; }
    public unsafe struct cou { private fixed byte data[32]; }
    public unsafe struct cov { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerPairAllocator { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerIterator { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerTreeVal { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerIteratorBase { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerNodeAllocator { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerMapTraits { private fixed byte data[32]; }
    public unsafe struct NameValueConstIterator { private fixed byte data[32]; }
    public unsafe struct NameValueVector { private fixed byte data[32]; }
    public unsafe struct NameValueIterator { private fixed byte data[32]; }
    public unsafe struct NameValueAllocator { private fixed byte data[32]; }
    public unsafe struct NameValueVectorVal { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerKeyLess { private fixed byte data[32]; }
    public unsafe struct SelectionHandlerTreeNodes { private fixed byte data[32]; public struct _Node { private fixed byte data[32]; } }
    public unsafe struct DocumentTreeNodes { private fixed byte data[32]; public struct _Node { private fixed byte data[32]; } }
}

namespace ATL
{
    /// <summary>
    /// A bare byte block with no constructor or destructor, unlike ATL's CComVariant, which
    /// initializes its VARIANT to empty and clears it when destroyed.
    /// </summary>
    public unsafe struct CComVariant { private fixed byte data[16]; }
    public unsafe struct ComPtrA { private fixed byte data[16]; }
    public unsafe struct ComPtrB { private fixed byte data[16]; }
    public unsafe struct ComPtrC { private fixed byte data[16]; }
    public unsafe struct ComPtrD { private fixed byte data[16]; }
    public unsafe struct ComPtrE { private fixed byte data[16]; }
    public unsafe struct ComPtrF { private fixed byte data[16]; }
    public unsafe struct DispatchPtr { private fixed byte data[16]; }
    public unsafe struct UnknownPtr { private fixed byte data[16]; }
    public unsafe struct ZcadDocumentNoAddRef { private fixed byte data[16]; }
    public unsafe struct ZcadDocumentPtr { private fixed byte data[16]; }
    public unsafe struct ZcadDocumentsNoAddRef { private fixed byte data[16]; }
    public unsafe struct ZcadDocumentsPtr { private fixed byte data[16]; }
    public unsafe struct cw { private fixed byte data[16]; }
}
