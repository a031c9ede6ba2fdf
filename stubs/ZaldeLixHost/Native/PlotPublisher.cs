// Stand-in for the CAD program's publisher and its publish and options dialogs (not rebuilt here):
// it publishes the sheets of a sheet list plainly through the plot engine, into one text file for
// all sheets or one per sheet, and tells the publish, DWF-metadata and publish-UI reactors what it
// does, as the CAD's publisher would. Its dialogs ask on the command line.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    public static unsafe class HostPublisher
    {
        /// <summary>
        /// Publishes a sheet list held by a native DSD: each sheet's layout, entity by entity, then
        /// the file (or files) moved into place. Returns 0 when the job was published, 1 when it
        /// failed (a drawing that cannot be read, a file that cannot be written).
        /// </summary>
        public static int Publish(ZcPlDSDData* data)
        {
            DsdRecord dsd = DsdRecord.From(data);
            ZcPlPlotLogger* logger = (ZcPlPlotLogger*)Native.Allocate((ulong)sizeof(ZcPlPlotLogger));
            List<string> log = new List<string>();
            try
            {
                return Run(data, dsd, logger, log) ? 0 : 1;
            }
            finally
            {
                Native.Free(logger);
                if (dsd.LogFilePath.Length > 0)
                    PlotEngine.TryWrite(dsd.LogFilePath, log);
            }
        }

        private static bool Run(ZcPlDSDData* data, DsdRecord dsd, ZcPlPlotLogger* logger, List<string> log)
        {
            ZcPublishBeforeJobInfo beforeInfo = new ZcPublishBeforeJobInfo { dsdData = data };
            ZcPublishBeforeJobInfo* before = &beforeInfo;
            PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishBeforeJobInfo*, void>)((ZcPublishReactorVtbl*)v)->aboutToBeginBackgroundPublishing; if (f != null) f((void*)r, before); });
            ZcPublishBeginJobInfo beginInfo = new ZcPublishBeginJobInfo { dsdData = data, plotLogger = logger };
            ZcPublishBeginJobInfo* begin = &beginInfo;
            PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishBeginJobInfo*, void>)((ZcPublishReactorVtbl*)v)->aboutToBeginPublishing; if (f != null) f((void*)r, begin); });

            bool multi = dsd.IsMultiSheet;
            string destination = dsd.DestinationName;
            if (destination.Length == 0 && dsd.Entries.Count > 0)
                destination = multi ? Path.ChangeExtension(dsd.Entries[0].DwgName, dsd.Extension) : Path.GetDirectoryName(Path.GetFullPath(dsd.Entries[0].DwgName));
            else if (!multi)
                destination = Path.GetDirectoryName(Path.GetFullPath(destination));
            List<PlotSheet> sheets = new List<PlotSheet>();
            List<string> output = new List<string>();
            List<KeyValuePair<string, string>> moves = new List<KeyValuePair<string, string>>();
            bool ok = true;
            foreach (DsdEntryRecord entry in dsd.Entries)
            {
                Database db = OpenDrawing(entry.DwgName);
                // Any layout other than Model fails the whole job here and stops the loop, while a
                // CAD program's publisher also publishes a drawing's paper-space layouts.
                if (db == null || !string.Equals(entry.Layout, "Model", StringComparison.OrdinalIgnoreCase))
                {
                    log.Add(db == null ? "Cannot read " + entry.DwgName : "No layout " + entry.Layout + " in " + entry.DwgName);
                    CommandLine.Write(log[log.Count - 1] + "." + Environment.NewLine);
                    ok = false;
                    break;
                }
                sheets.Add(new PlotSheet { DrawingName = entry.DwgName, Database = db, Layout = entry.Layout });
            }
            if (ok && sheets.Count > 0)
                ok = PlotEngine.Plot(Path.GetFileName(destination), sheets, (int)dsd.NoOfCopies, destination, ZcPlPlotReactor.PlotType.kPlot, (sheet, i) =>
                {
                    List<string> lines = PublishSheet(dsd.Entries[i], sheet, logger);
                    log.Add("Published " + sheet.Layout + " of " + sheet.DrawingName);
                    if (multi)
                    {
                        output.AddRange(lines);
                        return true;
                    }
                    string temp = Path.GetTempFileName();
                    moves.Add(new KeyValuePair<string, string>(temp, Path.Combine(destination, Path.GetFileNameWithoutExtension(sheet.DrawingName) + "-" + sheet.Layout + dsd.Extension)));
                    return PlotEngine.TryWrite(temp, new[] { "ZALDELIX-" + dsd.SheetType + " 1" }.Concat(lines));
                });
            fixed (char* pDestination = destination ?? "", pPassword = dsd.Password)
            {
                if (ok && multi)
                {
                    ZcPublishAggregationInfo aggregationInfo = new ZcPublishAggregationInfo { plotLogger = logger, dwfFileName = pDestination, dwfPassword = pPassword };
                    ZcPublishAggregationInfo* aggregation = &aggregationInfo;
                    PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishAggregationInfo*, void>)((ZcPublishReactorVtbl*)v)->beginAggregation; if (f != null) f((void*)r, aggregation); });
                    string temp = Path.GetTempFileName();
                    moves.Add(new KeyValuePair<string, string>(temp, destination));
                    ok = PlotEngine.TryWrite(temp, new[] { "ZALDELIX-" + dsd.SheetType + " 1", "SHEETS " + sheets.Count.ToString(CultureInfo.InvariantCulture) }.Concat(output));
                }
                ZcPublishReactorInfo jobInfo = new ZcPublishReactorInfo { dwfFileName = pDestination, dwfPassword = pPassword, isMultiSheetDwf = multi };
                ZcPublishReactorInfo* info = &jobInfo;
                if (ok)
                {
                    PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishReactorInfo*, void>)((ZcPublishReactorVtbl*)v)->aboutToEndPublishing; if (f != null) f((void*)r, info); });
                    foreach (KeyValuePair<string, string> move in moves)
                        if (ok)
                            ok = Move(move.Key, move.Value, jobInfo);
                }
                foreach (KeyValuePair<string, string> move in moves)
                    File.Delete(move.Key);
                info->tempDwfFileName = null;
                if (ok)
                {
                    PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishReactorInfo*, void>)((ZcPublishReactorVtbl*)v)->endPublish; if (f != null) f((void*)r, info); });
                    CommandLine.Write("Published " + sheets.Count + " sheet(s) to " + destination + "." + Environment.NewLine);
                }
                else
                {
                    PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishReactorInfo*, void>)((ZcPublishReactorVtbl*)v)->cancelledOrFailedPublishing; if (f != null) f((void*)r, info); });
                    CommandLine.Write("Publishing failed." + Environment.NewLine);
                }
            }
            return ok;
        }

        /// <summary>Moves a written temporary file into place, after telling the reactors.</summary>
        private static bool Move(string temp, string file, ZcPublishReactorInfo moveInfo)
        {
            fixed (char* pTemp = temp, pFile = file)
            {
                moveInfo.dwfFileName = pFile;
                moveInfo.tempDwfFileName = pTemp;
                ZcPublishReactorInfo* info = &moveInfo;
                PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishReactorInfo*, void>)((ZcPublishReactorVtbl*)v)->aboutToMoveFile; if (f != null) f((void*)r, info); });
            }
            try
            {
                File.Copy(temp, file, true);
                return true;
            }
            catch (System.Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException || e is NotSupportedException)
            {
                CommandLine.Write("Cannot write " + file + ": " + e.Message + Environment.NewLine);
                return false;
            }
        }

        /// <summary>A sheet's lines, telling the reactors about the sheet and each entity on it.</summary>
        private static List<string> PublishSheet(DsdEntryRecord entry, PlotSheet sheet, ZcPlPlotLogger* logger)
        {
            List<string> lines = new List<string> { "SHEET " + sheet.DrawingName + "|" + sheet.Layout + "|" + entry.Title };
            IntPtr entryBlock = NativeBlock.Alloc(entry);
            string uniqueId = Path.GetFileNameWithoutExtension(sheet.DrawingName) + "-" + sheet.Layout;
            fixed (char* pId = uniqueId)
            {
                ZcPublishSheetInfo sheetInfo = new ZcPublishSheetInfo { dsdEntry = (ZcPlDSDEntry*)entryBlock, plotLogger = logger, uniqueId = pId };
                ZcPublishSheetInfo* pSheet = &sheetInfo;
                PlotReactors.Each(PlotReactors.Publish, (r, v) => { var f = (delegate*<void*, ZcPublishSheetInfo*, void>)((ZcPublishReactorVtbl*)v)->beginPublishingSheet; if (f != null) f((void*)r, pSheet); });
            }
            NativeBlock.Free(entryBlock);
            ZcDMMSheetReactorInfo sheetData = new ZcDMMSheetReactorInfo
            {
                database = (ZcDbDatabase*)sheet.Database.UnmanagedObject,
                plotLogger = logger,
                plotLayoutId = new ZcDbObjectId { m_id = sheet.Database.CurrentSpaceId.OldIdPtr.ToInt32() },
                plotPaperUnit = 1,
                plotType = ZcPlPlotReactor.PlotType.kPlot,
            };
            ZcDMMSheetReactorInfo* info = &sheetData;
            PlotReactors.Each(PlotReactors.Metadata, (r, v) => { var f = (delegate*<void*, ZcDMMSheetReactorInfo*, void>)((ZcDMMReactorVtbl*)v)->beginSheet; if (f != null) f((void*)r, info); });
            foreach (Entity e in sheet.Entities)
                fixed (char* pId = e.ObjectId.Handle.ToString("X", CultureInfo.InvariantCulture))
                {
                    ZcDMMEntityReactorInfo entityInfo = new ZcDMMEntityReactorInfo { entity = (ZcDbEntity*)e.UnmanagedObject, plotLogger = logger, uniqueEntityId = pId };
                    ZcDMMEntityReactorInfo* entity = &entityInfo;
                    PlotReactors.Each(PlotReactors.Metadata, (r, v) => { var f = (delegate*<void*, ZcDMMEntityReactorInfo*, void>)((ZcDMMReactorVtbl*)v)->beginEntity; if (f != null) f((void*)r, entity); });
                    lines.Add(PlotEngine.EntityLine(e));
                    PlotReactors.Each(PlotReactors.Metadata, (r, v) => { var f = (delegate*<void*, ZcDMMEntityReactorInfo*, void>)((ZcDMMReactorVtbl*)v)->endEntity; if (f != null) f((void*)r, entity); });
                }
            PlotReactors.Each(PlotReactors.Metadata, (r, v) => { var f = (delegate*<void*, ZcDMMSheetReactorInfo*, void>)((ZcDMMReactorVtbl*)v)->endSheet; if (f != null) f((void*)r, info); });
            return lines;
        }

        /// <summary>An open drawing's database, or the drawing read from its file; null when it cannot be read.</summary>
        private static Database OpenDrawing(string name)
        {
            foreach (HostDocument doc in DocManager.Documents)
                if (string.Equals(doc.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(Path.GetFileName(doc.Name), name, StringComparison.OrdinalIgnoreCase))
                    return doc.Database;
            try
            {
                Database db = new Database(false, true);
                db.ReadDwgFile(name, FileShare.Read, true, null);
                return db;
            }
            catch (EvnoTec.ZaldeLix.Runtime.Exception)
            {
                return null;
            }
        }

        /// <summary>A native DSD of the current drawing's layouts, published to a file beside it.</summary>
        public static ZcPlDSDData* CurrentDrawingSheets()
        {
            DsdRecord dsd = new DsdRecord { SheetType = ZcPlDSDEntry.SheetType.kSingleDWF };
            HostDocument doc = DocManager.Current;
            if (doc != null)
            {
                dsd.ProjectPath = Path.GetDirectoryName(Path.GetFullPath(doc.Name));
                dsd.Entries.Add(new DsdEntryRecord { DwgName = doc.Name, Layout = "Model" });
            }
            return (ZcPlDSDData*)NativeBlock.Alloc(dsd);
        }

        /// <summary>Publishes a sheet-list file; 0 when published, 1 when it failed, 2 when the file cannot be read.</summary>
        public static int PublishFile(string fileName)
        {
            DsdRecord dsd;
            try
            {
                dsd = DsdRecord.Read(fileName);
            }
            catch (System.Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException || e is FormatException || e is OverflowException)
            {
                CommandLine.Write("Cannot read the sheet list " + fileName + ": " + e.Message + Environment.NewLine);
                return 2;
            }
            IntPtr data = NativeBlock.Alloc(dsd);
            try
            {
                return Publish((ZcPlDSDData*)data);
            }
            finally
            {
                NativeBlock.Free(data);
            }
        }

        /// <summary>
        /// The options dialog over a DSD: the publish-UI reactors hear that it opens, then the user
        /// picks the sheet type and the file name. Returns 1 (OK) with the choices in the DSD, or 2
        /// (Cancel).
        /// </summary>
        public static int OptionsDialog(ZcPlDSDData* data, string title)
        {
            DsdRecord dsd = DsdRecord.From(data);
            ZcPublishUIReactorInfo info = new ZcPublishUIReactorInfo { dsdData = data };
            // The stand-in's dialog has no property sheet that a reactor could extend.
            IUnknown* none = null;
            IUnknown** unknown = &none;
            ZcPublishUIReactorInfo* pInfo = &info;
            PlotReactors.Each(PlotReactors.PublishUI, (r, v) => { var f = (delegate*<void*, IUnknown**, ZcPublishUIReactorInfo*, void>)((ZcPublishUIReactorVtbl*)v)->initPublishOptionsDialog; if (f != null) f((void*)r, unknown, pInfo); });
            CommandLine.Write((title ?? "Publish Options") + Environment.NewLine);
            string multi = CommandLine.Prompt("Multi-sheet file [Yes/No] <" + (dsd.IsMultiSheet ? "Yes" : "No") + ">: ");
            if (multi == null)
                return 2;
            string name = CommandLine.Prompt("File name <" + dsd.DestinationName + ">: ");
            if (name == null)
                return 2;
            if (multi.Length > 0)
                dsd.SheetType = multi.StartsWith("Y", StringComparison.OrdinalIgnoreCase) ? ZcPlDSDEntry.SheetType.kMultiDWF : ZcPlDSDEntry.SheetType.kSingleDWF;
            if (name.Length > 0)
                dsd.DestinationName = Path.GetFullPath(name);
            return 1;
        }

        /// <summary>
        /// The publish dialog: it lists the sheets and page setups, then publishes, opens the
        /// options dialog or is cancelled.
        /// </summary>
        public static void PublishDialog(ZcPlDSDData* data, string[] pageSetups, string optionsTitle, string optionsButton)
        {
            DsdRecord dsd = DsdRecord.From(data);
            CommandLine.Write("Sheets to publish:" + Environment.NewLine);
            foreach (DsdEntryRecord e in dsd.Entries)
                CommandLine.Write("  " + Path.GetFileName(e.DwgName) + " - " + e.Layout + Environment.NewLine);
            if (pageSetups.Length > 0)
                CommandLine.Write("Page setups: " + string.Join(", ", pageSetups) + Environment.NewLine);
            while (true)
            {
                string answer = CommandLine.Prompt("Enter an option [Publish/Options (" + optionsButton + ")/Cancel] <Publish>: ");
                if (answer == null || answer.StartsWith("C", StringComparison.OrdinalIgnoreCase))
                    return;
                if (answer.StartsWith("O", StringComparison.OrdinalIgnoreCase))
                    OptionsDialog(data, optionsTitle);
                else
                {
                    Publish(data);
                    return;
                }
            }
        }
    }
}
