using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.GraphicsSystem;
using EvnoTec.ZaldeLix.Publishing;
using ZaldeLix.Host;

/// <summary>
/// The native glue of plotting, publishing and the graphics system. Each reactor is a block whose
/// first slot points to its table of entry points, which are the Module1 notification thunks. The
/// publish, DWF-metadata and publish-UI reactors keep their event bits at 8 and their Publisher
/// handle at 12; the GS reactor its Manager handle at 8 and its event bits at 12.
/// </summary>
internal partial class Module1
{
    private static unsafe ZcPlPlotReactorVtbl* s_plotReactorVtbl;
    private static unsafe ZcPublishReactorVtbl* s_publishReactorVtbl;
    private static unsafe ZcDMMReactorVtbl* s_dmmReactorVtbl;
    private static unsafe ZcPublishUIReactorVtbl* s_publishUIReactorVtbl;
    private static unsafe ZcGsReactorVtbl* s_gsReactorVtbl;

    // ---- the plot reactor that PlotReactorManager keeps while it has handlers ----

    private static unsafe ZcPlPlotReactorVtbl* PlotReactorVtbl()
    {
        if (s_plotReactorVtbl == null)
        {
            ZcPlPlotReactorVtbl* v = (ZcPlPlotReactorVtbl*)@new((ulong)sizeof(ZcPlPlotReactorVtbl));
            v->beginPlot = (delegate*<UnmanagedPlotReactor*, ZcPlPlotProgress*, ZcPlPlotReactor.PlotType, void>)&OnBeginPlot;
            v->beginDocument = (delegate*<UnmanagedPlotReactor*, ZcPlPlotInfo*, char*, int, bool, char*, void>)&OnBeginDocument;
            v->beginPage = (delegate*<UnmanagedPlotReactor*, ZcPlPlotPageInfo*, ZcPlPlotInfo*, bool, void>)&OnBeginPage;
            v->endPage = (delegate*<UnmanagedPlotReactor*, ZcPlPlotProgress.SheetCancelStatus, void>)&OnEndPage;
            v->endDocument = (delegate*<UnmanagedPlotReactor*, ZcPlPlotProgress.PlotCancelStatus, void>)&OnEndDocument;
            v->endPlot = (delegate*<UnmanagedPlotReactor*, ZcPlPlotProgress.PlotCancelStatus, void>)&OnEndPlot;
            v->plotCancelled = (delegate*<UnmanagedPlotReactor*, void>)&OnPlotCancelled;
            v->pageCancelled = (delegate*<UnmanagedPlotReactor*, void>)&OnPageCancelled;
            s_plotReactorVtbl = v;
        }
        return s_plotReactorVtbl;
    }

    /// <summary>Makes a plot reactor and registers it with the host's plot reactor manager.</summary>
    internal static unsafe UnmanagedPlotReactor* CreateUnmanagedPlotReactor()
    {
        UnmanagedPlotReactor* reactor = (UnmanagedPlotReactor*)@new((ulong)sizeof(UnmanagedPlotReactor));
        *(ZcPlPlotReactorVtbl**)reactor = PlotReactorVtbl();
        zcplPlotReactorMgrAddReactor((ZcPlPlotReactor*)reactor);
        return reactor;
    }

    /// <summary>Unregisters a plot reactor from the host's plot reactor manager, destroys and frees it.</summary>
    internal static unsafe void DeleteUnmanagedPlotReactor(UnmanagedPlotReactor* reactor)
    {
        zcplPlotReactorMgrRemoveReactor((ZcPlPlotReactor*)reactor);
        DestroyUnmanagedPlotReactor(reactor);
        delete(reactor);
    }

    // ---- the sheet-list array (DsdEntryArray): entries are 8 bytes, constructed over the physical length ----

    /// <summary>
    /// Allocates a buffer of physical-length entries, each default-constructed. On failure both
    /// lengths are zeroed and false is returned.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DsdEntryArrayAllocate(DsdEntryArray* self)
    {
        int physicalLength = *(int*)((nint)self + 4);
        ZcPlDSDEntry* buffer = (ZcPlDSDEntry*)@new((ulong)physicalLength * 8);
        *(ZcPlDSDEntry**)((nint)self + 16) = buffer;
        if (buffer == null)
        {
            *(int*)((nint)self + 4) = 0;
            *(int*)((nint)self + 8) = 0;
            return false;
        }
        for (int i = 0; i < physicalLength; i++)
            ConstructDsdEntry((ZcPlDSDEntry*)((nint)buffer + i * 8));
        return true;
    }

    /// <summary>Destroys nCount entries of a buffer and frees it. A null buffer is ignored.</summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool DsdEntryArrayFree(DsdEntryArray* self, ZcPlDSDEntry* pBuf, uint nCount)
    {
        if (pBuf != null)
        {
            for (uint i = 0; i < nCount; i++)
                DestroyDsdEntry((ZcPlDSDEntry*)((nint)pBuf + i * 8));
            delete(pBuf);
        }
        return true;
    }

    /// <summary>
    /// Inserts a copy of value at index, moving the later entries up one place. A full array grows
    /// by its grow length first; the value is copied before, as it may lie in the old buffer.
    /// </summary>
    internal static unsafe DsdEntryArray* DsdEntryArrayInsertAt(DsdEntryArray* self, int index, ZcPlDSDEntry* value)
    {
        ZcPlDSDEntry copy = default;
        CopyConstructDsdEntry(&copy, value);
        int length = *(int*)((nint)self + 8);
        if (length >= *(int*)((nint)self + 4))
            DsdEntryArraySetPhysicalLength(self, length + Math.Max(*(int*)((nint)self + 12), 1));
        ZcPlDSDEntry* buffer = *(ZcPlDSDEntry**)((nint)self + 16);
        for (int i = length; i > index; i--)
            AssignDsdEntry((ZcPlDSDEntry*)((nint)buffer + i * 8), (ZcPlDSDEntry*)((nint)buffer + (i - 1) * 8));
        AssignDsdEntry((ZcPlDSDEntry*)((nint)buffer + index * 8), &copy);
        *(int*)((nint)self + 8) = length + 1;
        DestroyDsdEntry(&copy);
        return self;
    }

    // ---- the publish, DWF-metadata and publish-UI reactors of the Publisher ----

    private static unsafe ZcPublishReactorVtbl* PublishReactorVtbl()
    {
        if (s_publishReactorVtbl == null)
        {
            ZcPublishReactorVtbl* v = (ZcPublishReactorVtbl*)@new((ulong)sizeof(ZcPublishReactorVtbl));
            v->aboutToBeginBackgroundPublishing = (delegate*<ZcPublishReactor*, ZcPublishBeforeJobInfo*, void>)&PublishReactorAboutToBeginBackgroundPublishing;
            v->aboutToBeginPublishing = (delegate*<ZcPublishReactor*, ZcPublishBeginJobInfo*, void>)&PublishReactorAboutToBeginPublishing;
            v->beginPublishingSheet = (delegate*<ZcPublishReactor*, ZcPublishSheetInfo*, void>)&PublishReactorBeginPublishingSheet;
            v->beginAggregation = (delegate*<ZcPublishReactor*, ZcPublishAggregationInfo*, void>)&PublishReactorBeginAggregation;
            v->aboutToEndPublishing = (delegate*<ZcPublishReactor*, ZcPublishReactorInfo*, void>)&PublishReactorAboutToEndPublishing;
            v->aboutToMoveFile = (delegate*<ZcPublishReactor*, ZcPublishReactorInfo*, void>)&PublishReactorAboutToMoveFile;
            v->endPublish = (delegate*<ZcPublishReactor*, ZcPublishReactorInfo*, void>)&PublishReactorEndPublish;
            v->cancelledOrFailedPublishing = (delegate*<ZcPublishReactor*, ZcPublishReactorInfo*, void>)&PublishReactorCancelledOrFailedPublishing;
            s_publishReactorVtbl = v;
        }
        return s_publishReactorVtbl;
    }

    private static unsafe ZcDMMReactorVtbl* DmmReactorVtbl()
    {
        if (s_dmmReactorVtbl == null)
        {
            ZcDMMReactorVtbl* v = (ZcDMMReactorVtbl*)@new((ulong)sizeof(ZcDMMReactorVtbl));
            v->beginSheet = (delegate*<ZcDMMReactor*, ZcDMMSheetReactorInfo*, void>)&DmmReactorBeginSheet;
            v->beginEntity = (delegate*<ZcDMMReactor*, ZcDMMEntityReactorInfo*, void>)&DmmReactorBeginEntity;
            v->endEntity = (delegate*<ZcDMMReactor*, ZcDMMEntityReactorInfo*, void>)&DmmReactorEndEntity;
            v->endSheet = (delegate*<ZcDMMReactor*, ZcDMMSheetReactorInfo*, void>)&DmmReactorEndSheet;
            s_dmmReactorVtbl = v;
        }
        return s_dmmReactorVtbl;
    }

    private static unsafe ZcPublishUIReactorVtbl* PublishUIReactorVtbl()
    {
        if (s_publishUIReactorVtbl == null)
        {
            ZcPublishUIReactorVtbl* v = (ZcPublishUIReactorVtbl*)@new((ulong)sizeof(ZcPublishUIReactorVtbl));
            v->initPublishOptionsDialog = (delegate*<ZcPublishUIReactor*, IUnknown**, ZcPublishUIReactorInfo*, void>)&PublishUIReactorInitPublishOptionsDialog;
            s_publishUIReactorVtbl = v;
        }
        return s_publishUIReactorVtbl;
    }

    /// <summary>Constructs a Publisher's reactor in place: its table, no event bits, the Publisher handle.</summary>
    private static unsafe void ConstructPublisherReactor(void* reactor, void* vtbl, Publisher publisher)
    {
        *(void**)reactor = vtbl;
        *(int*)((nint)reactor + 8) = 0;
        PublisherRootInit((PublisherGcRoot*)((nint)reactor + 12));
        PublisherRootAssign((PublisherGcRoot*)((nint)reactor + 12), publisher);
    }

    /// <summary>Frees a Publisher's reactor, which was allocated with AllocHGlobal, and its handle.</summary>
    private static unsafe void FreePublisherReactor(void* reactor)
    {
        PublisherRootFree((PublisherGcRoot*)((nint)reactor + 12));
        Marshal.FreeHGlobal((IntPtr)reactor);
    }

    internal static unsafe MgPublishReactor* ConstructPublishReactor(MgPublishReactor* reactor, Publisher publisher)
    {
        ConstructPublisherReactor(reactor, PublishReactorVtbl(), publisher);
        zcPublishAddReactor((ZcPublishReactor*)reactor);
        return reactor;
    }

    internal static unsafe void DestroyPublishReactor(MgPublishReactor* reactor)
    {
        zcPublishRemoveReactor((ZcPublishReactor*)reactor);
        FreePublisherReactor(reactor);
    }

    internal static unsafe MgDwfMetadataManagerReactor* ConstructDwfMetadataManagerReactor(MgDwfMetadataManagerReactor* reactor, Publisher publisher)
    {
        ConstructPublisherReactor(reactor, DmmReactorVtbl(), publisher);
        zcDMMAddReactor((ZcDMMReactor*)reactor);
        return reactor;
    }

    internal static unsafe void DestroyDwfMetadataManagerReactor(MgDwfMetadataManagerReactor* reactor)
    {
        zcDMMRemoveReactor((ZcDMMReactor*)reactor);
        FreePublisherReactor(reactor);
    }

    internal static unsafe MgPublishUIReactor* ConstructPublishUIReactor(MgPublishUIReactor* reactor, Publisher publisher)
    {
        ConstructPublisherReactor(reactor, PublishUIReactorVtbl(), publisher);
        zcPublishUIAddReactor((ZcPublishUIReactor*)reactor);
        return reactor;
    }

    internal static unsafe void DestroyPublishUIReactor(MgPublishUIReactor* reactor)
    {
        zcPublishUIRemoveReactor((ZcPublishUIReactor*)reactor);
        FreePublisherReactor(reactor);
    }

    // ---- the GS reactor of a GraphicsSystem.Manager ----

    private static unsafe ZcGsReactorVtbl* GsReactorVtbl()
    {
        if (s_gsReactorVtbl == null)
        {
            ZcGsReactorVtbl* v = (ZcGsReactorVtbl*)@new((ulong)sizeof(ZcGsReactorVtbl));
            v->viewWasCreated = (delegate*<CGsReactorImpl*, ZcGsView*, void>)&GsReactorViewWasCreated;
            v->viewToBeDestroyed = (delegate*<CGsReactorImpl*, ZcGsView*, void>)&GsReactorViewToBeDestroyed;
            v->gsToBeUnloaded = (delegate*<CGsReactorImpl*, ZcGsClassFactory*, void>)&GsReactorGsToBeUnloaded;
            v->configWasModified = (delegate*<CGsReactorImpl*, void>)&GsReactorConfigWasModified;
            s_gsReactorVtbl = v;
        }
        return s_gsReactorVtbl;
    }

    /// <summary>Constructs a Manager's GS reactor in place and registers it with the graphics system.</summary>
    internal static unsafe CGsReactorImpl* ConstructGsReactor(CGsReactorImpl* reactor, Manager manager)
    {
        *(ZcGsReactorVtbl**)reactor = GsReactorVtbl();
        GsManagerRootInit((GsManagerGcRoot*)((nint)reactor + 8));
        GsManagerRootAssign((GsManagerGcRoot*)((nint)reactor + 8), manager);
        *(int*)((nint)reactor + 12) = 0;
        zcgsAddReactor((ZcGsReactor*)reactor);
        return reactor;
    }

    /// <summary>Unregisters a Manager's GS reactor and frees it and its handle.</summary>
    internal static unsafe void DestroyGsReactor(CGsReactorImpl* reactor)
    {
        zcgsRemoveReactor((ZcGsReactor*)reactor);
        GsManagerRootFree((GsManagerGcRoot*)((nint)reactor + 8));
        delete(reactor);
    }
}

internal unsafe partial struct MgPublishReactor
{
    internal MgPublishReactor* ctor_MgPublishReactor(Publisher publisher)
    {
        fixed (MgPublishReactor* self = &this)
            return Module1.ConstructPublishReactor(self, publisher);
    }

    internal void SetFlag(int flag)
    {
        fixed (MgPublishReactor* self = &this)
            Module1.PublishReactorAddFlag(self, flag);
    }
}

internal unsafe partial struct MgDwfMetadataManagerReactor
{
    internal MgDwfMetadataManagerReactor* ctor_MgDwfMetadataManagerReactor(Publisher publisher)
    {
        fixed (MgDwfMetadataManagerReactor* self = &this)
            return Module1.ConstructDwfMetadataManagerReactor(self, publisher);
    }

    internal void SetFlag(int flag)
    {
        fixed (MgDwfMetadataManagerReactor* self = &this)
            Module1.DmmReactorAddFlag(self, flag);
    }
}

internal unsafe partial struct MgPublishUIReactor
{
    internal MgPublishUIReactor* ctor_MgPublishUIReactor(Publisher publisher)
    {
        fixed (MgPublishUIReactor* self = &this)
            return Module1.ConstructPublishUIReactor(self, publisher);
    }

    internal void SetFlag(int flag)
    {
        fixed (MgPublishUIReactor* self = &this)
            Module1.PublishUIReactorAddFlag(self, flag);
    }
}
