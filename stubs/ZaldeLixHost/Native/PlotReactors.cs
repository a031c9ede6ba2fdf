// Stand-in for the CAD program's plot, publish, DWF-metadata, publish-UI and graphics-system reactor
// interfaces and its sheet-list array (not rebuilt here): a reactor is a block whose first slot
// points to its table of entry points, which the host calls with the reactor itself. An entry is
// held as an address (Mono 6.8 cannot lay out fields of function-pointer type) and called as the
// function pointer its comment gives; an entry left zero is not called.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace ZaldeLix.Host
{
    /// <summary>Plot notifications, in the order a plot raises them.</summary>
    public unsafe struct ZcPlPlotReactorVtbl
    {
        public IntPtr beginPlot; // delegate*<void*, ZcPlPlotProgress*, ZcPlPlotReactor.PlotType, void>
        public IntPtr beginDocument; // delegate*<void*, ZcPlPlotInfo*, char*, int, bool, char*, void>
        public IntPtr beginPage; // delegate*<void*, ZcPlPlotPageInfo*, ZcPlPlotInfo*, bool, void>
        public IntPtr endPage; // delegate*<void*, ZcPlPlotProgress.SheetCancelStatus, void>
        public IntPtr endDocument; // delegate*<void*, ZcPlPlotProgress.PlotCancelStatus, void>
        public IntPtr endPlot; // delegate*<void*, ZcPlPlotProgress.PlotCancelStatus, void>
        public IntPtr plotCancelled; // delegate*<void*, void>
        public IntPtr pageCancelled; // delegate*<void*, void>
    }

    /// <summary>Publish-job notifications.</summary>
    public unsafe struct ZcPublishReactorVtbl
    {
        public IntPtr aboutToBeginBackgroundPublishing; // delegate*<void*, ZcPublishBeforeJobInfo*, void>
        public IntPtr aboutToBeginPublishing; // delegate*<void*, ZcPublishBeginJobInfo*, void>
        public IntPtr beginPublishingSheet; // delegate*<void*, ZcPublishSheetInfo*, void>
        public IntPtr beginAggregation; // delegate*<void*, ZcPublishAggregationInfo*, void>
        public IntPtr aboutToEndPublishing; // delegate*<void*, ZcPublishReactorInfo*, void>
        public IntPtr aboutToMoveFile; // delegate*<void*, ZcPublishReactorInfo*, void>
        public IntPtr endPublish; // delegate*<void*, ZcPublishReactorInfo*, void>
        public IntPtr cancelledOrFailedPublishing; // delegate*<void*, ZcPublishReactorInfo*, void>
    }

    /// <summary>DWF-metadata notifications: each sheet, and each entity on it.</summary>
    public unsafe struct ZcDMMReactorVtbl
    {
        public IntPtr beginSheet; // delegate*<void*, ZcDMMSheetReactorInfo*, void>
        public IntPtr beginEntity; // delegate*<void*, ZcDMMEntityReactorInfo*, void>
        public IntPtr endEntity; // delegate*<void*, ZcDMMEntityReactorInfo*, void>
        public IntPtr endSheet; // delegate*<void*, ZcDMMSheetReactorInfo*, void>
    }

    /// <summary>Publish-UI notifications.</summary>
    public unsafe struct ZcPublishUIReactorVtbl
    {
        public IntPtr initPublishOptionsDialog; // delegate*<void*, IUnknown**, ZcPublishUIReactorInfo*, void>
    }

    /// <summary>Graphics-system notifications.</summary>
    public unsafe struct ZcGsReactorVtbl
    {
        public IntPtr viewWasCreated; // delegate*<void*, ZcGsView*, void>
        public IntPtr viewToBeDestroyed; // delegate*<void*, ZcGsView*, void>
        public IntPtr gsToBeUnloaded; // delegate*<void*, ZcGsClassFactory*, void>
        public IntPtr configWasModified; // delegate*<void*, void>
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
