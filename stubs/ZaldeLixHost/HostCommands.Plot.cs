// Stand-in for the CAD program's own plot, publish and view commands (not rebuilt here): PLOT,
// PUBLISH, VPORTS, ZOOM and 3DCONFIG run the host's plot engine, publisher and graphics system.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace ZaldeLix.Host
{
    internal static partial class HostCommands
    {
        static partial void AddPlotCommands(Dictionary<string, Action<string[]>> table)
        {
            table["PLOT"] = Plot;
            table["PUBLISH"] = Publish;
            table["VPORTS"] = Viewports;
            table["ZOOM"] = Zoom;
            table["3DCONFIG"] = Configure;
        }

        /// <summary>PLOT [file]: plots the current drawing's layout to a plot file.</summary>
        private static void Plot(string[] args)
        {
            HostDocument doc = DocManager.Current;
            if (doc == null)
                return;
            string fallback = Path.ChangeExtension(doc.Name, null) + "-Model.plt";
            string file = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Enter file name <" + fallback + ">: ");
            if (file == null)
                return;
            PlotSheet sheet = new PlotSheet { DrawingName = doc.Name, Database = doc.Database };
            if (!PlotEngine.PlotToFiles(Path.GetFileName(doc.Name), new[] { sheet }, file.Length == 0 ? fallback : file))
                CommandLine.Write("Plot cancelled." + Environment.NewLine);
        }

        /// <summary>PUBLISH [sheet list]: publishes a sheet-list file, or with Enter the current drawing's layouts.</summary>
        private static void Publish(string[] args)
        {
            string file = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Sheet list file <current drawing>: ");
            if (file == null)
                return;
            if (file.Length > 0)
                HostPublisher.PublishFile(file);
            else
                Native.zcplPublishSelectedLayouts(false);
        }

        /// <summary>VPORTS [n]: gives the current drawing n viewports, then lists them.</summary>
        private static void Viewports(string[] args)
        {
            HostDocument doc = DocManager.Current;
            if (doc == null)
                return;
            string count = args.Length > 0 ? args[0] : CommandLine.Prompt("Number of viewports <" + GsSystem.Viewports(doc).Count + ">: ");
            if (count == null)
                return;
            int n;
            if (count.Length > 0)
            {
                if (!int.TryParse(count, NumberStyles.Integer, CultureInfo.InvariantCulture, out n) || n < 1)
                {
                    CommandLine.Write("Requires a positive whole number." + Environment.NewLine);
                    return;
                }
                GsSystem.SetViewportCount(doc, n);
            }
            foreach (HostViewport vp in GsSystem.Viewports(doc))
                CommandLine.Write(vp + Environment.NewLine);
        }

        /// <summary>ZOOM: shows a window of the drawing, given by two corners, in viewport 1.</summary>
        private static void Zoom(string[] args)
        {
            HostDocument doc = DocManager.Current;
            if (doc == null)
                return;
            string first = CommandLine.Prompt("Specify first corner: ");
            string second = first == null ? null : CommandLine.Prompt("Specify opposite corner: ");
            if (string.IsNullOrEmpty(first) || string.IsNullOrEmpty(second))
                return;
            Point3d a = DrawingFile.ParsePoint(first), b = DrawingFile.ParsePoint(second);
            HostViewport vp = GsSystem.Viewports(doc)[0];
            vp.Target = new Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, (a.Z + b.Z) / 2);
            vp.Width = Math.Abs(b.X - a.X);
            vp.Height = Math.Abs(b.Y - a.Y);
        }

        /// <summary>3DCONFIG: sets the graphics system's configuration.</summary>
        private static void Configure(string[] args)
        {
            string smooth = CommandLine.Prompt("Smooth display [Yes/No] <" + (GsSystem.SmoothDisplay ? "Yes" : "No") + ">: ");
            if (smooth != null)
                GsSystem.Configure(smooth.Length == 0 ? GsSystem.SmoothDisplay : smooth.StartsWith("Y", StringComparison.OrdinalIgnoreCase));
        }
    }
}
