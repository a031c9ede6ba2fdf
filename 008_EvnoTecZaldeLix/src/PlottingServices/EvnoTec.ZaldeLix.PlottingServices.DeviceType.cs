/*
 * Kind of plot device. Uninitialized is -1; SystemPrinter, PC3File, and OneOffConfig are 0 to 2.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.PlottingServices
{
    public enum DeviceType
    {
        Uninitialized = -1,
        SystemPrinter,
        PC3File,
        OneOffConfig
    }
}
