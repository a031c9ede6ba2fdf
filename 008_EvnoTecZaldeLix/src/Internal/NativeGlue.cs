// The product's own native glue that the C++/CLI layer declared beside the managed API: reactor
// implementations, gcroot holders and array templates. Module1 and the wrappers address their
// fields by byte offset, so they are declared as blocks of the size the code reaches.
#pragma warning disable CS0169

internal unsafe struct UnmanagedPlotReactor { private fixed byte data[32]; }
internal unsafe struct DocumentGcRoot { private fixed byte data[32]; }
internal unsafe struct DocumentCollectionGcRoot { private fixed byte data[32]; }
internal unsafe struct MgPointMonitorImp { private fixed byte data[32]; }
internal unsafe struct MgPointFilterImp { private fixed byte data[32]; }
internal unsafe struct Resbuf { private fixed byte data[32]; }
internal unsafe struct ObjectIdArray { private fixed byte data[32]; }
internal unsafe struct VoidPtrArray { private fixed byte data[32]; }
internal unsafe struct SSet { private fixed byte data[32]; }
internal unsafe struct StringToWchar { private fixed byte data[32]; }
internal unsafe struct JigPromptWrapper { private fixed byte data[32]; }
internal unsafe struct MgInputContextReactorImp { private fixed byte data[32]; }
internal unsafe struct MgUserInteractionContext { private fixed byte data[32]; }
/// <summary>The API's palette set: the CAD's palette set (CZdUiPaletteSet) with the events asked for and its PaletteSet.</summary>
internal unsafe struct MgPaletteSetImp { internal void* vtbl; internal HWND__* m_hWnd; internal uint m_dwStyle; private System.IntPtr state; internal int m_flags; internal System.IntPtr m_set; }
/// <summary>The API's palette: the CAD's palette (CZdUiPalette) with what it shows.</summary>
internal unsafe struct MgPaletteImp { internal void* vtbl; internal HWND__* m_hWnd; private System.IntPtr state; internal System.IntPtr m_content; }
/// <summary>A pane or tray item of the API: the CAD's item (ZcStatusBarItem) with its wrapper.</summary>
internal unsafe struct MgStatusBarItemImp { internal void* vtbl; private System.IntPtr state; internal System.IntPtr m_wrapper; }
internal unsafe partial struct MgPublishReactor { private fixed byte data[32]; }
internal unsafe partial struct MgPublishUIReactor { private fixed byte data[32]; }
internal unsafe partial struct MgDwfMetadataManagerReactor { private fixed byte data[32]; }
/// <summary>A context-menu extension as the CAD's shortcut-menu context: its extension and the menu last built.</summary>
internal unsafe struct ContextMenuExtImpl { internal void* vtbl; internal System.IntPtr m_ext; internal HMENU__* m_menu; }
internal unsafe struct CApplicationReactorImpl { private fixed byte data[32]; }
internal unsafe struct SelectionTextInputHandlerGcRoot { private fixed byte data[32]; }
internal unsafe struct NativeIntArray { private fixed byte data[32]; }
internal unsafe struct IntMapTreeNodes { private fixed byte data[32]; internal unsafe struct _Node { private fixed byte data[32]; } }
internal unsafe struct NavTreeNodeArray { private fixed byte data[32]; }
// The sheet-list array: lengths at 4, 8 and 12 as the 32-bit layout keeps them; the buffer pointer at 16.
internal unsafe struct DsdEntryArray { private fixed byte data[32]; }
internal unsafe struct NativeObjectIdArray { private fixed byte data[32]; }
internal unsafe struct NavigationKeyArray { private fixed byte data[32]; }
internal unsafe struct IntMapPair { private fixed byte data[32]; }
internal unsafe struct IntMapConstIterator { private fixed byte data[32]; }
internal unsafe struct IntMapIterator { private fixed byte data[32]; }
internal unsafe struct EditorGcRoot { private fixed byte data[32]; }
internal unsafe struct IntMapPairAllocator { private fixed byte data[32]; }
internal unsafe struct StringPointerArray { private fixed byte data[32]; }
internal unsafe struct WindowArray { private fixed byte data[32]; }
internal unsafe struct IntMapTree { private fixed byte data[32]; }
internal unsafe struct ResourceInfoArray { private fixed byte data[32]; }
internal unsafe struct GsManagerGcRoot { private fixed byte data[32]; }
internal unsafe struct ResultBufferGcRoot { private fixed byte data[32]; }
internal unsafe struct PointMonitorGcRoot { private fixed byte data[32]; }
internal unsafe struct NativeSubIntArray { private fixed byte data[32]; }
internal unsafe struct PublisherGcRoot { private fixed byte data[32]; }
internal unsafe struct DrawJigGcRoot { private fixed byte data[32]; }
internal unsafe struct JigGcRoot { private fixed byte data[32]; }
internal unsafe struct FullSubentPathArray { private fixed byte data[32]; }
internal unsafe struct IntMapIteratorBase { private fixed byte data[32]; }
internal unsafe struct IntMapNodeAllocator { private fixed byte data[32]; }
internal unsafe struct IntMapTreeVal { private fixed byte data[32]; }
internal unsafe struct EPlotPropertyArray { private fixed byte data[32]; }
internal unsafe struct IntMapKeyLess { private fixed byte data[32]; }
internal unsafe struct DimDataArray { private fixed byte data[32]; }
internal unsafe struct PointMonitorRootHolder { private fixed byte data[32]; }
internal unsafe struct CurveArray { private fixed byte data[32]; }
internal unsafe struct NestedIdArray { private fixed byte data[32]; }
internal unsafe struct IntMapTraits { private fixed byte data[32]; }
internal unsafe struct DrawJigRootHolder { private fixed byte data[32]; }
internal unsafe struct JigRootHolder { private fixed byte data[32]; }
internal unsafe struct ur { private fixed byte data[32]; }
internal unsafe struct NativePoint3dArray { private fixed byte data[32]; }

/// <summary>A selection-set name: two machine words, as the host hands it out.</summary>
public struct ZdsName { public long name1; public long name2; }

namespace EvnoTec.ZaldeLix.GraphicsSystem
{
    internal unsafe struct CGsReactorImpl { private fixed byte data[32]; }
}
