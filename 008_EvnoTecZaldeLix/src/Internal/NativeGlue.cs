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
internal unsafe struct MgPaletteSetImp { private fixed byte data[32]; }
internal unsafe struct MgPaletteImp { private fixed byte data[32]; }
internal unsafe partial struct MgPublishReactor { private fixed byte data[32]; }
internal unsafe partial struct MgPublishUIReactor { private fixed byte data[32]; }
internal unsafe partial struct MgDwfMetadataManagerReactor { private fixed byte data[32]; }
internal unsafe struct ContextMenuExtImpl { private fixed byte data[32]; }
internal unsafe struct CApplicationReactorImpl { private fixed byte data[32]; }
internal unsafe struct coq { private fixed byte data[32]; }
internal unsafe struct uo { private fixed byte data[32]; }
internal unsafe struct gbj { private fixed byte data[32]; internal unsafe struct _Node { private fixed byte data[32]; } }
internal unsafe struct feq { private fixed byte data[32]; }
// The sheet-list array: lengths at 4, 8 and 12 as the 32-bit layout keeps them; the buffer pointer at 16.
internal unsafe struct dqj { private fixed byte data[32]; }
internal unsafe struct gj { private fixed byte data[32]; }
internal unsafe struct fep { private fixed byte data[32]; }
internal unsafe struct gbk { private fixed byte data[32]; }
internal unsafe struct gad { private fixed byte data[32]; }
internal unsafe struct gbh { private fixed byte data[32]; }
internal unsafe struct avn { private fixed byte data[32]; }
internal unsafe struct gbe { private fixed byte data[32]; }
internal unsafe struct drh { private fixed byte data[32]; }
internal unsafe struct yf { private fixed byte data[32]; }
internal unsafe struct gbd { private fixed byte data[32]; }
internal unsafe struct fcr { private fixed byte data[32]; }
internal unsafe struct dlq { private fixed byte data[32]; }
internal unsafe struct dhx { private fixed byte data[32]; }
internal unsafe struct ye { private fixed byte data[32]; }
internal unsafe struct uq { private fixed byte data[32]; }
internal unsafe struct fvk { private fixed byte data[32]; }
internal unsafe struct avr { private fixed byte data[32]; }
internal unsafe struct avq { private fixed byte data[32]; }
internal unsafe struct um { private fixed byte data[32]; }
internal unsafe struct gbl { private fixed byte data[32]; }
internal unsafe struct gbm { private fixed byte data[32]; }
internal unsafe struct gbi { private fixed byte data[32]; }
internal unsafe struct ke { private fixed byte data[32]; }
internal unsafe struct gae { private fixed byte data[32]; }
internal unsafe struct awt { private fixed byte data[32]; }
internal unsafe struct yb { private fixed byte data[32]; }
internal unsafe struct un { private fixed byte data[32]; }
internal unsafe struct ul { private fixed byte data[32]; }
internal unsafe struct gbo { private fixed byte data[32]; }
internal unsafe struct avp { private fixed byte data[32]; }
internal unsafe struct avo { private fixed byte data[32]; }
internal unsafe struct ur { private fixed byte data[32]; }
internal unsafe struct uj { private fixed byte data[32]; }

/// <summary>A selection-set name: two machine words, as the host hands it out.</summary>
public struct ZdsName { public long name1; public long name2; }

namespace EvnoTec.ZaldeLix.GraphicsSystem
{
    internal unsafe struct CGsReactorImpl { private fixed byte data[32]; }
}
