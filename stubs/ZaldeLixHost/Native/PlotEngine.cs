// Stand-in for the CAD program's plot engine (not rebuilt here): it plots layouts plainly, a small
// text file per page, and tells the plot reactors what it does, as the CAD's engine would.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;

namespace ZaldeLix.Host
{
    /// <summary>A layout to plot. The stand-in's drawings have one layout, Model, which shows model space.</summary>
    public sealed class PlotSheet
    {
        public string DrawingName;
        public Database Database;
        public string Layout = "Model";

        public IEnumerable<Entity> Entities => Database.CurrentSpaceEntities();
    }

    public static unsafe class PlotEngine
    {
        /// <summary>0 while nothing plots, 1 while a foreground plot runs.</summary>
        public static int State { get; private set; }

        /// <summary>
        /// Plots the sheets as one document. plotPage writes a page (the sheet and its index) and
        /// returns false when it cannot, which cancels that page and the plot. Returns true when
        /// every page was plotted.
        /// </summary>
        public static bool Plot(string documentName, IList<PlotSheet> sheets, int copies, string fileName,
            ZcPlPlotReactor.PlotType type, Func<PlotSheet, int, bool> plotPage)
        {
            ZcPlPlotProgress* progress = (ZcPlPlotProgress*)Native.Allocate((ulong)sizeof(ZcPlPlotProgress));
            IntPtr[] infos = sheets.Select(s => NativeBlock.Alloc(s)).ToArray();
            var status = ZcPlPlotProgress.PlotCancelStatus.kPlotContinue;
            State = 1;
            try
            {
                PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotProgress*, ZcPlPlotReactor.PlotType, void>)((ZcPlPlotReactorVtbl*)v)->beginPlot; if (f != null) f((void*)r, progress, type); });
                fixed (char* name = documentName, file = fileName ?? "")
                {
                    char* n = name, pf = file;
                    ZcPlPlotInfo* first = infos.Length > 0 ? (ZcPlPlotInfo*)infos[0] : null;
                    PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotInfo*, char*, int, bool, char*, void>)((ZcPlPlotReactorVtbl*)v)->beginDocument; if (f != null) f((void*)r, first, n, copies, fileName != null, pf); });
                }
                for (int i = 0; i < sheets.Count; i++)
                {
                    // The stand-in's drawings hold no raster images, OLE objects or gradient fills,
                    // and it plots no shaded viewports.
                    ZcPlPlotPageInfo pageInfo = new ZcPlPlotPageInfo { entityCount = sheets[i].Entities.Count() };
                    ZcPlPlotPageInfo* page = &pageInfo;
                    ZcPlPlotInfo* info = (ZcPlPlotInfo*)infos[i];
                    bool last = i == sheets.Count - 1;
                    PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotPageInfo*, ZcPlPlotInfo*, bool, void>)((ZcPlPlotReactorVtbl*)v)->beginPage; if (f != null) f((void*)r, page, info, last); });
                    if (!plotPage(sheets[i], i))
                    {
                        PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, void>)((ZcPlPlotReactorVtbl*)v)->pageCancelled; if (f != null) f((void*)r); });
                        PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotProgress.SheetCancelStatus, void>)((ZcPlPlotReactorVtbl*)v)->endPage; if (f != null) f((void*)r, ZcPlPlotProgress.SheetCancelStatus.kSheetCanceledByCaller); });
                        PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, void>)((ZcPlPlotReactorVtbl*)v)->plotCancelled; if (f != null) f((void*)r); });
                        status = ZcPlPlotProgress.PlotCancelStatus.kPlotCanceledByCaller;
                        break;
                    }
                    PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotProgress.SheetCancelStatus, void>)((ZcPlPlotReactorVtbl*)v)->endPage; if (f != null) f((void*)r, ZcPlPlotProgress.SheetCancelStatus.kSheetContinue); });
                }
                PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotProgress.PlotCancelStatus, void>)((ZcPlPlotReactorVtbl*)v)->endDocument; if (f != null) f((void*)r, status); });
                PlotReactors.Each(PlotReactors.Plot, (r, v) => { var f = (delegate*<void*, ZcPlPlotProgress.PlotCancelStatus, void>)((ZcPlPlotReactorVtbl*)v)->endPlot; if (f != null) f((void*)r, status); });
            }
            finally
            {
                State = 0;
                foreach (IntPtr info in infos)
                    NativeBlock.Free(info);
                Native.Free(progress);
            }
            return status == ZcPlPlotProgress.PlotCancelStatus.kPlotContinue;
        }

        /// <summary>
        /// Plots layouts to files, one per page: the given file for a single page, else the file's
        /// name with the page number. Tells on the command line what it wrote.
        /// </summary>
        public static bool PlotToFiles(string documentName, IList<PlotSheet> sheets, string fileName)
        {
            return Plot(documentName, sheets, 1, fileName, ZcPlPlotReactor.PlotType.kPlot, (sheet, i) =>
            {
                string file = sheets.Count == 1 ? fileName
                    : Path.Combine(Path.GetDirectoryName(Path.GetFullPath(fileName)), Path.GetFileNameWithoutExtension(fileName) + "-" + (i + 1) + Path.GetExtension(fileName));
                if (!TryWrite(file, PageLines(sheet, i, sheets.Count)))
                    return false;
                CommandLine.Write("Plotted " + sheet.Layout + " of " + Path.GetFileName(sheet.DrawingName) + " to " + file + "." + Environment.NewLine);
                return true;
            });
        }

        /// <summary>A plotted page: a header, the layout's extents and one line per entity.</summary>
        public static IEnumerable<string> PageLines(PlotSheet sheet, int page, int pages)
        {
            yield return "ZALDELIX-PLOT 1";
            yield return "DRAWING " + sheet.DrawingName;
            yield return "LAYOUT " + sheet.Layout;
            yield return string.Format(CultureInfo.InvariantCulture, "PAGE {0} OF {1}", page + 1, pages);
            Extents3d? extents = null;
            foreach (Entity e in sheet.Entities)
                if (e.Bounds.HasValue)
                {
                    Extents3d x = extents ?? e.Bounds.Value;
                    x.AddExtents(e.Bounds.Value);
                    extents = x;
                }
            if (extents.HasValue)
                yield return "EXTENTS " + DrawingFile.FormatPoint(extents.Value.MinPoint) + " " + DrawingFile.FormatPoint(extents.Value.MaxPoint);
            foreach (Entity e in sheet.Entities)
                yield return EntityLine(e);
        }

        public static string EntityLine(Entity e)
        {
            IFileEntity fe = e as IFileEntity;
            return "ENTITY " + (fe != null ? fe.FileType + " " + e.Layer + " " + string.Join(" ", fe.FileData()) : e.GetType().Name + " " + e.Layer);
        }

        /// <summary>Writes a file; false when it cannot be written.</summary>
        public static bool TryWrite(string file, IEnumerable<string> lines)
        {
            try
            {
                File.WriteAllLines(file, lines);
                return true;
            }
            catch (System.Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException || e is NotSupportedException)
            {
                CommandLine.Write("Cannot write " + file + ": " + e.Message + Environment.NewLine);
                return false;
            }
        }
    }
}
