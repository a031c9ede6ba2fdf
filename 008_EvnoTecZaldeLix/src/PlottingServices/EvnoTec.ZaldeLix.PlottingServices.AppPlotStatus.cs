/*
 * Plot status codes. DwfFilePlotted, PlottingMessage, and NoPlotYet are -3 to -1. PlotStart is 0
 * and the outcomes count up to PlotHadSystemError at 4.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum AppPlotStatus
    {
        DwfFilePlotted = -3,
        PlottingMessage = -2,
        NoPlotYet = -1,
        PlotStart,
        ViewPlotLog,
        PlotSuccessful,
        PlotHadErrors,
        PlotHadSystemError
    }
}
