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

        public static int yii(ZcPlPlotPageInfo* page) => page->entityCount;
        public static int yij(ZcPlPlotPageInfo* page) => page->rasterCount;
        public static int yik(ZcPlPlotPageInfo* page) => page->oleObjectCount;
        public static int yil(ZcPlPlotPageInfo* page) => page->gradientCount;
        public static int yim(ZcPlPlotPageInfo* page) => page->shadedViewportType;

        // ---- sheet-set descriptions: a native DSD or entry holds a GC handle to its record ----

        private static void Place(void* place, object record) { *(IntPtr*)place = GCHandle.ToIntPtr(GCHandle.Alloc(record)); }

        private static void Replace(void* target, object record)
        {
            GCHandle handle = GCHandle.FromIntPtr(*(IntPtr*)target);
            handle.Target = record;
        }

        public static ZcPlDSDData* ConstructDsdData(ZcPlDSDData* place) { Place(place, new DsdRecord()); return place; }
        public static ZcPlDSDData* yeq(ZcPlDSDData* place, ZcPlDSDData* source) { Place(place, DsdRecord.From(source).Copy()); return place; }

        public static ZcPlDSDData* yer(ZcPlDSDData* target, ZcPlDSDData* source)
        {
            if (target != source)
                Replace(target, DsdRecord.From(source).Copy());
            return target;
        }

        public static char* yes(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("ProjectPath", r.ProjectPath); }
        public static char* yeu(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("DestinationName", r.DestinationName); }
        public static char* yfa(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("Password", r.Password); }
        public static char* yfi(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("SheetSetName", r.SheetSetName); }
        public static char* yfs(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("SelectionSetName", r.SelectionSetName); }
        public static char* yfu(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("CategoryName", r.CategoryName); }
        public static char* yfw(ZcPlDSDData* d) { DsdRecord r = DsdRecord.From(d); return r.Text("LogFilePath", r.LogFilePath); }

        /// <summary>Fills an entry array with copies of the DSD's sheets.</summary>
        public static void yew(ZcPlDSDData* d, ZcPlDSDEntryArray* entries)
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
        public static void yex(ZcPlDSDData* d, ZcPlDSDEntryArray* entries)
        {
            DsdRecord r = DsdRecord.From(d);
            r.Entries.Clear();
            for (int i = 0; i < entries->logicalLength; i++)
                r.Entries.Add(DsdEntryRecord.From(entries->buffer + i).Copy());
        }

        public static ZcPlDSDEntry.SheetType yey(ZcPlDSDData* d) => DsdRecord.From(d).SheetType;
        public static void yez(ZcPlDSDData* d, ZcPlDSDEntry.SheetType value) { DsdRecord.From(d).SheetType = value; }
        public static uint yfe(ZcPlDSDData* d) => DsdRecord.From(d).MajorVersion;
        public static void yff(ZcPlDSDData* d, uint value) { DsdRecord.From(d).MajorVersion = value; }
        public static uint yfg(ZcPlDSDData* d) => DsdRecord.From(d).MinorVersion;
        public static void yfh(ZcPlDSDData* d, uint value) { DsdRecord.From(d).MinorVersion = value; }
        public static uint yfk(ZcPlDSDData* d) => DsdRecord.From(d).NoOfCopies;
        public static void yfl(ZcPlDSDData* d, uint value) { DsdRecord.From(d).NoOfCopies = value; }
        public static bool yfn(ZcPlDSDData* d) => DsdRecord.From(d).IsSheetSet;
        public static void yfm(ZcPlDSDData* d, bool value) { DsdRecord.From(d).IsSheetSet = value; }
        public static bool yfo(ZcPlDSDData* d) => DsdRecord.From(d).IsHomogeneous;
        public static void yfp(ZcPlDSDData* d, bool value) { DsdRecord.From(d).IsHomogeneous = value; }
        public static bool yfq(ZcPlDSDData* d) => DsdRecord.From(d).PlotStampOn;
        public static void yfr(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PlotStampOn = value; }
        public static bool yga(ZcPlDSDData* d) => DsdRecord.From(d).IncludeLayerInfo;
        public static void ygb(ZcPlDSDData* d, bool value) { DsdRecord.From(d).IncludeLayerInfo = value; }
        public static bool ygc(ZcPlDSDData* d) => DsdRecord.From(d).PromptForDwfName;
        public static void ygd(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PromptForDwfName = value; }
        public static bool yge(ZcPlDSDData* d) => DsdRecord.From(d).PwdProtectPublishedDwf;
        public static void ygf(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PwdProtectPublishedDwf = value; }
        public static bool ygg(ZcPlDSDData* d) => DsdRecord.From(d).PromptForPassword;
        public static void ygh(ZcPlDSDData* d, bool value) { DsdRecord.From(d).PromptForPassword = value; }

        public static ZcPlDSDEntry* ConstructDsdEntry(ZcPlDSDEntry* place) { Place(place, new DsdEntryRecord()); return place; }

        public static void DestroyDsdEntry(ZcPlDSDEntry* entry)
        {
            if (*(IntPtr*)entry != IntPtr.Zero)
                GCHandle.FromIntPtr(*(IntPtr*)entry).Free();
            *(IntPtr*)entry = IntPtr.Zero;
        }

        public static ZcPlDSDEntry* ygi(ZcPlDSDEntry* place, ZcPlDSDEntry* source) { Place(place, DsdEntryRecord.From(source).Copy()); return place; }

        public static ZcPlDSDEntry* ygk(ZcPlDSDEntry* target, ZcPlDSDEntry* source)
        {
            if (target != source)
                Replace(target, DsdEntryRecord.From(source).Copy());
            return target;
        }

        public static char* ygl(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("DwgName", r.DwgName); }
        public static char* ygn(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("Layout", r.Layout); }
        public static char* ygp(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("Title", r.Title); }
        public static char* ygr(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("Nps", r.Nps); }
        public static char* ygt(ZcPlDSDEntry* e) { DsdEntryRecord r = DsdEntryRecord.From(e); return r.Text("NpsSourceDwg", r.NpsSourceDwg); }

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
            yer(result, data);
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
