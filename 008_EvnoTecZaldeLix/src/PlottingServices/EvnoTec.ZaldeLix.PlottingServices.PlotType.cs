/*
 * Kind of plot run: Plot (0), Preview, BackgroundPackaging, or BackgroundPlot (3).
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum PlotType
    {
        Plot,
        Preview,
        BackgroundPackaging,
        BackgroundPlot
    }
}
