/*
 * What to refresh: All is 0, then the device list and the style list.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum RefreshCode
    {
        All,
        RefreshDevicesList,
        RefreshStyleList
    }
}
