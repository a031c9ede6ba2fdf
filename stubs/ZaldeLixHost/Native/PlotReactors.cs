// Stand-in for the CAD program's plot, publish, DWF-metadata, publish-UI and graphics-system reactor
// interfaces and its sheet-list array (not rebuilt here): a reactor is a block whose first slot
// points to its table of entry points, which the host calls with the reactor itself.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace ZaldeLix.Host
{
    /// <summary>Plot notifications, in the order a plot raises them.</summary>
    public unsafe struct ZcPlPlotReactorVtbl
    {
        public delegate*<void*, ZcPlPlotProgress*, ZcPlPlotReactor.PlotType, void> beginPlot;
        public delegate*<void*, ZcPlPlotInfo*, char*, int, bool, char*, void> beginDocument;
        public delegate*<void*, ZcPlPlotPageInfo*, ZcPlPlotInfo*, bool, void> beginPage;
        public delegate*<void*, ZcPlPlotProgress.SheetCancelStatus, void> endPage;
        public delegate*<void*, ZcPlPlotProgress.PlotCancelStatus, void> endDocument;
        public delegate*<void*, ZcPlPlotProgress.PlotCancelStatus, void> endPlot;
        public delegate*<void*, void> plotCancelled;
        public delegate*<void*, void> pageCancelled;
    }

    /// <summary>Publish-job notifications.</summary>
    public unsafe struct ZcPublishReactorVtbl
    {
        public delegate*<void*, ZcPublishBeforeJobInfo*, void> aboutToBeginBackgroundPublishing;
        public delegate*<void*, ZcPublishBeginJobInfo*, void> aboutToBeginPublishing;
        public delegate*<void*, ZcPublishSheetInfo*, void> beginPublishingSheet;
        public delegate*<void*, ZcPublishAggregationInfo*, void> beginAggregation;
        public delegate*<void*, ZcPublishReactorInfo*, void> aboutToEndPublishing;
        public delegate*<void*, ZcPublishReactorInfo*, void> aboutToMoveFile;
        public delegate*<void*, ZcPublishReactorInfo*, void> endPublish;
        public delegate*<void*, ZcPublishReactorInfo*, void> cancelledOrFailedPublishing;
    }

    /// <summary>DWF-metadata notifications: each sheet, and each entity on it.</summary>
    public unsafe struct ZcDMMReactorVtbl
    {
        public delegate*<void*, ZcDMMSheetReactorInfo*, void> beginSheet;
        public delegate*<void*, ZcDMMEntityReactorInfo*, void> beginEntity;
        public delegate*<void*, ZcDMMEntityReactorInfo*, void> endEntity;
        public delegate*<void*, ZcDMMSheetReactorInfo*, void> endSheet;
    }

    /// <summary>Publish-UI notifications.</summary>
    public unsafe struct ZcPublishUIReactorVtbl
    {
        public delegate*<void*, IUnknown**, ZcPublishUIReactorInfo*, void> initPublishOptionsDialog;
    }

    /// <summary>Graphics-system notifications.</summary>
    public unsafe struct ZcGsReactorVtbl
    {
        public delegate*<void*, ZcGsView*, void> viewWasCreated;
        public delegate*<void*, ZcGsView*, void> viewToBeDestroyed;
        public delegate*<void*, ZcGsClassFactory*, void> gsToBeUnloaded;
        public delegate*<void*, void> configWasModified;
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

        /// <summary>Calls an entry of every reactor in a list with the reactor and its table.</summary>
        internal static void Each<T>(List<IntPtr> list, Action<IntPtr, T> call) where T : unmanaged
        {
            foreach (IntPtr r in list.ToArray())
                call(r, **(T**)r);
        }
    }
}
