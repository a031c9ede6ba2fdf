/*
 * Cancel state of a plot. CancelStatusCount is 3, equal to the number of real states 0 to 2, so it
 * can size an array over them.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum PlotCancelStatus
    {
        Continue,
        CanceledByCaller,
        CanceledByCancelAllButton,
        CancelStatusCount = 3
    }
}
