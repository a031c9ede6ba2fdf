/*
 * Whether a device can plot to file: none (0), allowed (1), or required (2).
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum PlotToFileCapability
    {
        NoPlotToFile,
        PlotToFileAllowed,
        MustPlotToFile
    }
}
