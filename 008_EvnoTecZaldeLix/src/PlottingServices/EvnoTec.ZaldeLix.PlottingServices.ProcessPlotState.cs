/*
 * Plotting state: not plotting (0), foreground (1), or background (2).
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum ProcessPlotState
    {
        NotPlotting,
        ForegroundPlotting,
        BackgroundPlotting
    }
}
