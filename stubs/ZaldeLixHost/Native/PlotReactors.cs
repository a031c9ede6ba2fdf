// Stand-in for the CAD program's plot, publish, DWF-metadata, publish-UI and graphics-system reactor
// interfaces and its sheet-list array (not rebuilt here): a reactor is a block whose first slot
// points to its table of entry points, which the host calls with the reactor itself. An entry left
// null is not called. The entries are kept as void* (Mono 6.8 cannot lay out function-pointer
// fields) and cast where they are called; each comment gives the entry's shape.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace ZaldeLix.Host
{
    /// <summary>Plot notifications, in the order a plot raises them.</summary>
    public unsafe struct ZcPlPlotReactorVtbl
    {
        public void* beginPlot;  // (void*, ZcPlPlotProgress*, ZcPlPlotReactor.PlotType, void)
        public void* beginDocument;  // (void*, ZcPlPlotInfo*, char*, int, bool, char*, void)
        public void* beginPage;  // (void*, ZcPlPlotPageInfo*, ZcPlPlotInfo*, bool, void)
        public void* endPage;  // (void*, ZcPlPlotProgress.SheetCancelStatus, void)
        public void* endDocument;  // (void*, ZcPlPlotProgress.PlotCancelStatus, void)
        public void* endPlot;  // (void*, ZcPlPlotProgress.PlotCancelStatus, void)
        public void* plotCancelled;  // (void*, void)
        public void* pageCancelled;  // (void*, void)
    }

    /// <summary>Publish-job notifications.</summary>
    public unsafe struct ZcPublishReactorVtbl
    {
        public void* aboutToBeginBackgroundPublishing;  // (void*, ZcPublishBeforeJobInfo*, void)
        public void* aboutToBeginPublishing;  // (void*, ZcPublishBeginJobInfo*, void)
        public void* beginPublishingSheet;  // (void*, ZcPublishSheetInfo*, void)
        public void* beginAggregation;  // (void*, ZcPublishAggregationInfo*, void)
        public void* aboutToEndPublishing;  // (void*, ZcPublishReactorInfo*, void)
        public void* aboutToMoveFile;  // (void*, ZcPublishReactorInfo*, void)
        public void* endPublish;  // (void*, ZcPublishReactorInfo*, void)
        public void* cancelledOrFailedPublishing;  // (void*, ZcPublishReactorInfo*, void)
    }

    /// <summary>DWF-metadata notifications: each sheet, and each entity on it.</summary>
    public unsafe struct ZcDMMReactorVtbl
    {
        public void* beginSheet;  // (void*, ZcDMMSheetReactorInfo*, void)
        public void* beginEntity;  // (void*, ZcDMMEntityReactorInfo*, void)
        public void* endEntity;  // (void*, ZcDMMEntityReactorInfo*, void)
        public void* endSheet;  // (void*, ZcDMMSheetReactorInfo*, void)
    }

    /// <summary>Publish-UI notifications.</summary>
    public unsafe struct ZcPublishUIReactorVtbl
    {
        public void* initPublishOptionsDialog;  // (void*, IUnknown**, ZcPublishUIReactorInfo*, void)
    }

    /// <summary>Graphics-system notifications.</summary>
    public unsafe struct ZcGsReactorVtbl
    {
        public void* viewWasCreated;  // (void*, ZcGsView*, void)
        public void* viewToBeDestroyed;  // (void*, ZcGsView*, void)
        public void* gsToBeUnloaded;  // (void*, ZcGsClassFactory*, void)
        public void* configWasModified;  // (void*, void)
    }

    /// <summary>
    /// The array of sheet-list entries that the DSD getters fill: lengths at 4, 8 and 12 as the
    /// 32-bit layout keeps them, the buffer pointer (pointer size) at 16. Its entries are
    /// constructed over the whole physical length.
    /// </summary>
    [StructLayout(LayoutKind.Explicit, Size = 32)]
    public unsafe struct ZcPlDSDEntryArray
    {
        [FieldOffset(4)] public int physicalLength;
        [FieldOffset(8)] public int logicalLength;
        [FieldOffset(12)] public int growLength;
        [FieldOffset(16)] public ZcPlDSDEntry* buffer;
    }

    /// <summary>The reactors registered with the plot, publish and graphics parts of the host.</summary>
    public static unsafe class PlotReactors
    {
        internal static readonly List<IntPtr> Plot = new List<IntPtr>();
        internal static readonly List<IntPtr> Publish = new List<IntPtr>();
        internal static readonly List<IntPtr> Metadata = new List<IntPtr>();
        internal static readonly List<IntPtr> PublishUI = new List<IntPtr>();
        internal static readonly List<IntPtr> Gs = new List<IntPtr>();

        internal static void Add(List<IntPtr> list, void* reactor)
        {
            if (!list.Contains((IntPtr)reactor))
                list.Add((IntPtr)reactor);
        }

        /// <summary>Calls every reactor in a list with the reactor and its table of entry points.</summary>
        internal static void Each(List<IntPtr> list, Action<IntPtr, IntPtr> call)
        {
            foreach (IntPtr r in list.ToArray())
                call(r, *(IntPtr*)r);
        }
    }
}
