/*
 * How a plot preview ended; Normal is 0, then Plot, Cancel, Next, and Previous.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum PreviewEndPlotStatus
    {
        Normal,
        Plot,
        Cancel,
        Next,
        Previous
    }
}
