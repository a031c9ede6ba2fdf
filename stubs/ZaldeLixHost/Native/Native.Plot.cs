// Stand-in for the CAD program's native plotting, publishing and graphics-system API that the
// managed API calls (not rebuilt here): the plot state, the reactor managers, the sheet-set
// description (DSD) objects, the publisher and its dialogs, and the GS views of the viewports.
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    public static unsafe partial class Native
    {
        // ---- plot engine ----

        public static int zcplProcessPlotState() => PlotEngine.State;

        public static void zcplPlotReactorMgrAddReactor(ZcPlPlotReactor* reactor) { PlotReactors.Add(PlotReactors.Plot, reactor); }

        public static void zcplPlotReactorMgrRemoveReactor(ZcPlPlotReactor* reactor) { PlotReactors.Plot.Remove((IntPtr)reactor); }

        public static int PlotPageInfoEntityCount(ZcPlPlotPageInfo* page) => page->entityCount;
        public static int PlotPageInfoRasterCount(ZcPlPlotPageInfo* page) => page->rasterCount;
        public static int PlotPageInfoOleObjectCount(ZcPlPlotPageInfo* page) => page->oleObjectCount;
        public static int PlotPageInfoGradientCount(ZcPlPlotPageInfo* page) => page->gradientCount;
        public static int PlotPageInfoShadedViewportType(ZcPlPlotPageInfo* page) => page->shadedViewportType;

        // ---- sheet-set descriptions: a native DSD or entry holds a GC handle to its record ----

        private static void Place(void* place, object record) { *(IntPtr*)place = GCHandle.ToIntPtr(GCHandle.Alloc(record)); }

        private static void Replace(void* target, object record)
        {
            GCHandle handle = GCHandle.FromIntPtr(*(IntPtr*)target);
            handle.Target = record;
        }

        public static ZcPlDSDData* ConstructDsdData(ZcPlDSDData* place) { Place(place, new DsdRecord()); return place; }
        public static ZcPlDSDData* CopyConstructDsdData(ZcPlDSDData* place, ZcPlDSDData* source) { Place(place, DsdRecord.From(source).Copy()); return place; }

        public static ZcPlDSDData* AssignDsdData(ZcPlDSDData* target, ZcPlDSDData* source)
        {
            if (target != source)
                Replace(target, DsdRecord.From(source).Copy());
            return target;
        }

        public static char* DsdDataProjectPath(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("ProjectPath", r.ProjectPath); }
        public static char* DsdDataDestinationName(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("DestinationName", r.DestinationName); }
        public static char* DsdDataPassword(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("Password", r.Password); }
        public static char* DsdDataSheetSetName(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("SheetSetName", r.SheetSetName); }
        public static char* DsdDataSelectionSetName(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("SelectionSetName", r.SelectionSetName); }
        public static char* DsdDataCategoryName(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("CategoryName", r.CategoryName); }
        public static char* DsdDataLogFilePath(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("LogFilePath", r.LogFilePath); }

        /// <summary>Fills an entry array with copies of the DSD's sheets.</summary>
        public static void DsdDataGetEntries(ZcPlDSDData* d, ZcPlDSDEntryArray* entries)
        {
            DsdRecord r = DsdRecord.From(d);
            if (entries->physicalLength < r.Entries.Count)
            {
                for (int i = 0; i < entries->physicalLength; i++)
                    DestroyDsdEntry(entries->buffer + i);
                Free(entries->buffer);
                entries->physicalLength = r.Entries.Count;
                entries->buffer = (ZcPlDSDEntry*)Allocate((ulong)(r.Entries.Count * sizeof(ZcPlDSDEntry)));
                for (int i = 0; i < entries->physicalLength; i++)
                    ConstructDsdEntry(entries->buffer + i);
            }
            for (int i = 0; i < r.Entries.Count; i++)
                Replace(entries->buffer + i, r.Entries[i].Copy());
            entries->logicalLength = r.Entries.Count;
        }

        /// <summary>Makes the DSD's sheets copies of an entry array's entries.</summary>
        public static void DsdDataSetEntries(ZcPlDSDData* d, ZcPlDSDEntryArray* entries)
        {
            DsdRecord r = DsdRecord.From(d);
            r.Entries.Clear();
            for (int i = 0; i < entries->logicalLength; i++)
                r.Entries.Add(DsdEntryRecord.From(entries->buffer + i).Copy());
        }

        public static ZcPlDSDEntry.SheetType DsdDataSheetType(ZcPlDSDData* d) => DsdRecord.From(d).SheetType;
        public static void DsdDataSetSheetType(ZcPlDSDData* d, ZcPlDSDEntry.SheetType value) { DsdRecord.From(d).SheetType = value; }
        public static uint DsdDataMajorVersion(ZcPlDSDData* d) => DsdRecord.From(d).MajorVersion;
        public static void DsdDataSetMajorVersion(ZcPlDSDData* d, uint value) { DsdRecord.From(d).MajorVersion = value; }
        public static uint DsdDataMinorVersion(ZcPlDSDData* d) => DsdRecord.From(d).MinorVersion;
        public static void DsdDataSetMinorVersion(ZcPlDSDData* d, uint value) { DsdRecord.From(d).MinorVersion = value; }
        public static uint DsdDataNoOfCopies(ZcPlDSDData* d) => DsdRecord.From(d).NoOfCopies;
        public static void DsdDataSetNoOfCopies(ZcPlDSDData* d, uint value) { DsdRecord.From(d).NoOfCopies = value; }
        public static bool DsdDataIsSheetSet(ZcPlDSDData* d) => DsdRecord.From(d).IsSheetSet;
        public static void DsdDataSetIsSheetSet(ZcPlDSDData* d, bool value) { DsdRecord.From(d).IsSheetSet = value; }
        public static bool DsdDataIsHomogeneous(ZcPlDSDData* d) => DsdRecord.From(d).IsHomogeneous;
        public static void DsdDataSetIsHomogeneous(ZcPlDSDData* d, bool value) { DsdRecord.From(d).IsHomogeneous = value; }
        public static bool DsdDataPlotStampOn(ZcPlDSDData* d) => DsdRecord.From(d).PlotStampOn;
        public static void DsdDataSetPlotStampOn(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PlotStampOn = value; }
        public static bool DsdDataIncludeLayerInfo(ZcPlDSDData* d) => DsdRecord.From(d).IncludeLayerInfo;
        public static void DsdDataSetIncludeLayerInfo(ZcPlDSDData* d, bool value) { DsdRecord.From(d).IncludeLayerInfo = value; }
        public static bool DsdDataPromptForDwfName(ZcPlDSDData* d) => DsdRecord.From(d).PromptForDwfName;
        public static void DsdDataSetPromptForDwfName(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PromptForDwfName = value; }
        public static bool DsdDataPwdProtectPublishedDwf(ZcPlDSDData* d) => DsdRecord.From(d).PwdProtectPublishedDwf;
        public static void DsdDataSetPwdProtectPublishedDwf(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PwdProtectPublishedDwf = value; }
        public static bool DsdDataPromptForPassword(ZcPlDSDData* d) => DsdRecord.From(d).PromptForPassword;
        public static void DsdDataSetPromptForPassword(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PromptForPassword = value; }

        public static ZcPlDSDEntry* ConstructDsdEntry(ZcPlDSDEntry* place) { Place(place, new DsdEntryRecord()); return place; }

        public static void DestroyDsdEntry(ZcPlDSDEntry* entry)
        {
            if (*(IntPtr*)entry != IntPtr.Zero)
                GCHandle.FromIntPtr(*(IntPtr*)entry).Free();
            *(IntPtr*)entry = IntPtr.Zero;
        }

        public static ZcPlDSDEntry* CopyConstructDsdEntry(ZcPlDSDEntry* place, ZcPlDSDEntry* source) { Place(place, DsdEntryRecord.From(source).Copy()); return place; }

        public static ZcPlDSDEntry* AssignDsdEntry(ZcPlDSDEntry* target, ZcPlDSDEntry* source)
        {
            if (target != source)
                Replace(target, DsdEntryRecord.From(source).Copy());
            return target;
        }

        public static char* DsdEntryDwgName(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("DwgName", r.DwgName); }
        public static char* DsdEntryLayout(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("Layout", r.Layout); }
        public static char* DsdEntryTitle(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("Title", r.Title); }
        public static char* DsdEntryNps(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("Nps", r.Nps); }
        public static char* DsdEntryNpsSourceDwg(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("NpsSourceDwg", r.NpsSourceDwg); }

        // ---- publisher ----

        public static void zcPublishAddReactor(ZcPublishReactor* reactor) { PlotReactors.Add(PlotReactors.Publish, reactor); }
        public static void zcPublishRemoveReactor(ZcPublishReactor* reactor) { PlotReactors.Publish.Remove((IntPtr)reactor); }
        public static void zcDMMAddReactor(ZcDMMReactor* reactor) { PlotReactors.Add(PlotReactors.Metadata, reactor); }
        public static void zcDMMRemoveReactor(ZcDMMReactor* reactor) { PlotReactors.Metadata.Remove((IntPtr)reactor); }
        public static void zcPublishUIAddReactor(ZcPublishUIReactor* reactor) { PlotReactors.Add(PlotReactors.PublishUI, reactor); }
        public static void zcPublishUIRemoveReactor(ZcPublishUIReactor* reactor) { PlotReactors.PublishUI.Remove((IntPtr)reactor); }

        /// <summary>Publishes a sheet-list file (the stand-in has no progress dialog to show).</summary>
        public static int zcplPublishDsd(char* dsdFile, ZcPlPlotProgressDialog* progressDialog) => HostPublisher.PublishFile(new string(dsdFile));

        /// <summary>Publishes a DSD (the stand-in's plot configuration is the sheet type's device).</summary>
        public static int zcplPublishExecute(ZcPlDSDData* data, ZcPlPlotConfig* plotConfig) => HostPublisher.Publish(data);

        /// <summary>Publishes the current drawing's layouts (the stand-in has no page setups to override).</summary>
        public static int zcplPublishSelectedLayouts(bool overridePageSetup)
        {
            ZcPlDSDData* data = HostPublisher.CurrentDrawingSheets();
            try
            {
                return HostPublisher.Publish(data);
            }
            finally
            {
                NativeBlock.Free((IntPtr)data);
            }
        }

        /// <summary>The publish dialog over a DSD, with the named page setups and the files they come from.</summary>
        public static void zcplShowPublishDialog(ZcPlDSDData* data, ZcPlPlotConfig* plotConfig, char** pageSetups, char** pageSetupPaths, int pageSetupCount, char* optionsTitle, char* optionsButton)
        {
            string[] setups = new string[pageSetupCount];
            for (int i = 0; i < pageSetupCount; i++)
                setups[i] = new string(pageSetups[i]) + (pageSetupPaths[i] != null && *pageSetupPaths[i] != 0 ? " (" + new string(pageSetupPaths[i]) + ")" : "");
            HostPublisher.PublishDialog(data, setups, new string(optionsTitle), new string(optionsButton));
        }

        /// <summary>The options dialog over result, which starts as a copy of data; 1 (OK) or 2 (Cancel).</summary>
        public static int zcplShowDwfOptionsDialog(ZcPlDSDData* data, ZcPlPlotConfig* plotConfig, char* title, ZcPlDSDData* result)
        {
            AssignDsdData(result, data);
            return HostPublisher.OptionsDialog(result, new string(title));
        }

        // ---- graphics system ----

        public static ZcGsManager* zcgsGetGsManager(ZcApDocument* doc) => GsSystem.Manager(HostDocument.From(doc));
        public static void zcgsAddReactor(ZcGsReactor* reactor) { PlotReactors.Add(PlotReactors.Gs, reactor); }
        public static void zcgsRemoveReactor(ZcGsReactor* reactor) { PlotReactors.Gs.Remove((IntPtr)reactor); }
        public static ZcGsView* zcgsGetGsView(int viewportNumber, bool createIfNone) => GsSystem.GetView(viewportNumber, createIfNone);
        public static bool zcgsGetViewParameters(int viewportNumber, ZcGsView* view) => GsSystem.GetViewParameters(viewportNumber, view);

        /// <summary>Sets a viewport from a view (the stand-in draws nothing, so it has nothing to regenerate, rescale or sync).</summary>
        public static bool zcgsSetViewParameters(int viewportNumber, ZcGsView* view, bool regenRequired, bool rescaleRequired, bool syncRequired) =>
            GsSystem.SetViewParameters(viewportNumber, view);
    }
}
